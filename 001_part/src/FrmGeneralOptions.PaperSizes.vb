' Fills the paper-format drop-down on the general options form and the m_PaperSizes collection
' together, one fixed CyrazoPaperSize value at a time. For each value, GetCyrazoPaperSize supplies
' a width, a height and a caption. The value is stored under its caption, and the caption is
' appended to cmbPaperSize. Whenever the returned size equals the global print size
' g_PrintPaperX_MM by g_PrintPaperY_MM, that entry becomes the selection. The user-defined format
' is always appended last and is selected when no earlier entry set the box's text, so the
' drop-down and the collection end up holding the same captions in the same order.
Imports System.Windows.Forms
Imports System.Management
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Compatibility
Imports Cyrazo

Partial Friend Class FrmGeneralOptions
    Inherits System.Windows.Forms.Form

    '######################################################################################
#Region " PAPER FORMATS               *** WORK IN PROGRESS ***"
    '######################################################################################

    ' Add PaperSizes
    ''' <summary>
    ''' Fills the drop-down and m_PaperSizes in one pass and preselects the format whose size equals
    ''' g_PrintPaperX_MM by g_PrintPaperY_MM. Call it only once per collection. An existing
    ''' m_PaperSizes is kept, and Collection.Add raises an error for a key already present, so a
    ''' second call fails on the first format.
    ''' </summary>
    Private Sub pAddPaperSizes()

        ' These three outputs are shared by every format block below, and each GetCyrazoPaperSize
        ' call leaves new values in them. Each block must therefore read them straight after its
        ' own call, before the next format is fetched. intX and intY are Single, so fractional
        ' millimetre sizes are kept for the comparison.
        Dim intX As Single
        Dim intY As Single
        Dim strPaperFormat As String

        ' The collection is created only on first use, so every Add below has a target. Without
        ' it, the first m_PaperSizes.Add would fail with a NullReferenceException on a new form.
        If m_PaperSizes Is Nothing Then
            m_PaperSizes = New Collection
        End If

        ' Every format block follows the same fixed order: fetch the size and caption, store the
        ' value under the caption, append the caption to the box, then compare the size. The
        ' collection and the box only stay in step if the Add to m_PaperSizes succeeds before the
        ' caption is shown.
        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_10x14, intX, intY, strPaperFormat)
        ' The caption is the key in m_PaperSizes, so every format needs a caption of its own.
        ' Collection keys ignore case, so two captions that differ only in case also clash.
        ' Looking up the box's text gives back the CyrazoPaperSize value of the chosen entry.
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_10x14, strPaperFormat)
        ' Items.Add appends at the end, so right after this call Items.Count - 1 is the index of
        ' the caption just added. For example, after the third format (A0) is added, Count is 3
        ' and the index used below is 2.
        cmbPaperSize.Items.Add(strPaperFormat)
        ' The width is compared only with X and the height only with Y, using = with no tolerance.
        ' If the global size is 100 by 200, a format returning 100 and 200 matches, but one
        ' returning 200 and 100 does not. A value off by a fraction of a millimetre also fails,
        ' and the user-defined entry is chosen at the end instead. On Booleans, And evaluates both
        ' comparisons and yields their logical and.
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            ' The selection is made as soon as a match is found, and later matching formats
            ' overwrite it. If two formats return the same size, the one further down this list
            ' stays selected. Setting SelectedIndex raises the box's SelectedIndexChanged event
            ' here, while the list is still only partly filled.
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        ' From here on, each block repeats the same four steps for one more format. The sequence
        ' of blocks fixes both the order of entries in the drop-down and which of several
        ' equal-sized formats wins the selection. Inserting a new block anywhere changes the index
        ' positions of everything after it.
        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_11x17, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_11x17, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_A0, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_A0, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_A1, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_A1, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_A2, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_A2, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_A3, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_A3, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_A4, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_A4, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_A5, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_A5, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_B4, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_B4, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_B5, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_B5, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        ' The sheet formats are listed between B5 and the envelopes purely by where their blocks
        ' sit. Nothing in this method sorts captions or sizes, so the drop-down shows exactly this
        ' sequence.
        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_CSheet, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_CSheet, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_DSheet, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_DSheet, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Env10, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Env10, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Env11, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Env11, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Env12, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Env12, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Env14, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Env14, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        ' Env9 comes after Env14 here because the blocks are listed in this order, not sorted by
        ' number or size. Moving a block moves its entry in the drop-down too.
        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Env9, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Env9, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvB4, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvB4, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvB5, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvB5, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvB6, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvB6, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        ' EnvC5 is added before EnvC3 and EnvC4, so the envelope C formats are not in numeric
        ' order in the list. A caption returned here that equals an earlier one, even differing
        ' only in case, makes this Add raise an error and stops the fill part-way.
        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvC5, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvC5, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvC3, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvC3, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvC4, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvC4, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvC6, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvC6, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvC65, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvC65, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvDL, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvDL, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvItaly, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvItaly, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvMonarch, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvMonarch, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_EnvPersonal, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_EnvPersonal, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        ' If the ESheet caption duplicates an earlier key, the error is raised from the Add on the
        ' next line. The box then keeps only the captions appended so far, and the selection is
        ' left at whatever matched before this block.
        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_ESheet, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_ESheet, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Executive, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Executive, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_FanfoldLglGerman, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_FanfoldLglGerman, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_FanfoldStdGerman, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_FanfoldStdGerman, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_FanfoldUS, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_FanfoldUS, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Folio, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Folio, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Ledger, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Ledger, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Legal, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Legal, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        ' Letter, LetterSmall and the formats that follow are still checked for a size match. A
        ' match here overrides any earlier matching format, because the selection is simply
        ' overwritten again.
        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Letter, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Letter, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_LetterSmall, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_LetterSmall, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Note, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Note, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Quarto, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Quarto, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Statement, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Statement, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        Call GetCyrazoPaperSize(CyrazoPaperSize.avxPaper_Tabloid, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avxPaper_Tabloid, strPaperFormat)
        cmbPaperSize.Items.Add(strPaperFormat)
        If g_PrintPaperX_MM = intX And g_PrintPaperY_MM = intY Then
            cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1
        End If

        ' The user-defined format is fetched and stored like the others, but its returned size is
        ' never compared with the global size. It can only become the selection through the
        ' empty-text check after it, never through a size match.
        Call GetCyrazoPaperSize(CyrazoPaperSize.avPaperUserDefined, intX, intY, strPaperFormat)
        Call m_PaperSizes.Add(CyrazoPaperSize.avPaperUserDefined, strPaperFormat)
        ' Because this caption is appended last, Items.Count - 1 afterwards points at the
        ' user-defined entry. The check that follows relies on an empty box text meaning that no
        ' earlier block set a selection. A matched format whose caption is empty would also leave
        ' the text empty, and the user-defined entry would replace that selection.
        cmbPaperSize.Items.Add(strPaperFormat)

        ' select user-defined size (if no other CAD-standard size actually matched)
        If cmbPaperSize.Text = "" Then cmbPaperSize.SelectedIndex = cmbPaperSize.Items.Count - 1

    End Sub

    '######################################################################################
#End Region          ' PAPER FORMATS               *** WORK IN PROGRESS ***
    '######################################################################################

End Class
