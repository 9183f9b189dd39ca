' Shows a dialog for browsing a folder tree of library files and previewing the chosen file in the
' cCyrazo1 viewer. Load translates captions, builds the context menu, starts the viewer and calls
' pInitTree. pInitTree makes a root node that tvwDirs_BeforeExpand fills one level at a time;
' every node key is "ID:fullpath", where ID comes from the shared counter m_lID. Selecting a leaf
' in tvwDirs_AfterSelect clears the viewer, loads the file through the Import function for its
' extension, and may save it as an .AVX beside the source. The caller reads File, m_fOk, m_fEdit,
' m_Angle and m_Scale after the form closes, and FormClosed ends the viewer session begun in Load.
Option Explicit On

Imports System.IO
Imports Cyrazo.cCyrazo
Imports Cyrazo.CyrazoCommand
Imports Cyrazo.CyrazoLanguage
Imports Cyrazo.CyrazoProp
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
''' <summary>
''' Modal picker whose results are left in public fields and the File property rather than in a
''' dialog result, so they must be read after Close.
''' </summary>
Friend Class frmLibraries
    Inherits System.Windows.Forms.Form


    Private Const BIF_NONEWFOLDERBUTTON As Integer = 512 ' Don't show the new folder button

    ''' <summary>
    ''' Replaced in Load before use; tvwDirs takes its image indexes from it by full path, and
    ''' IndexOfKey gives -1 for a path with no image.
    ''' </summary>
    Private m_cIml As New ImageList
    Private m_lID As Integer
    Private m_shl As Object = CreateObject("Shell.Application")
    ''' <summary>
    ''' Path of the file currently previewed; empty when nothing valid is selected or after Cancel.
    ''' File returns it.
    ''' </summary>
    Private m_sFile As String
    ''' <summary>
    ''' Folder the tree is built from; set in Load, by the folder browser, or replaced by g_sOptDir
    ''' in pInitTree when it does not exist.
    ''' </summary>
    Private m_sRootFolder As String
    Private WithEvents m_cMenu As ContextMenuStrip
    ''' <summary>
    ''' Set only by OK or the Edit menu item; Escape and Cancel leave it False.
    ''' </summary>
    Public m_fOk As Boolean
    ''' <summary>
    ''' True only when the dialog was closed through the Edit menu item; m_fOk is then True as well.
    ''' </summary>
    Public m_fEdit As Boolean
    ''' <summary>
    ''' Filled from TXT_Angle and TXT_Scale by OK only. After Edit they keep their default of 0.
    ''' </summary>
    Public m_Angle As Single
    Public m_Scale As Single
    ''' <summary>
    ''' Only a right click opens the context menu, placed at the click point inside the viewer.
    ''' </summary>
    Private Sub cCyrazo1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cCyrazo1.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Right Then
            Exit Sub
        End If
        m_cMenu.Show(cCyrazo1, e.Location)
    End Sub

    Private Sub m_cMenu_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles m_cMenu.ItemClicked
        ' Menu items carry a fixed tag so the choice does not depend on the translated caption
        ' text.
        Select Case CStr(e.ClickedItem.Tag)
            Case "EDIT"
                ' Edit ends the dialog with the current file and skips the angle and scale read
                ' that OK performs.
                If IsFile(m_sFile) Then
                    m_fOk = True
                    m_fEdit = True
                    Close()
                End If
            Case "DELETE"
                ' Delete removes the file from disk, drops its node and empties the viewer. It
                ' then takes the text after the first colon of SelectedImageKey as a path, and
                ' m_sFile is cleared unless that names an existing file.
                If IsFile(m_sFile) Then
                    DeleteFile(m_sFile)
                    tvwDirs.SelectedNode.Remove()
                    cCyrazo1.DeleteAllItems()
                    Dim sFilename As String = tvwDirs.SelectedImageKey
                    sFilename = VB.Right(sFilename, Len(sFilename) - InStr(1, sFilename, ":"))
                    If IsFile(sFilename) Then
                        m_sFile = sFilename
                    Else
                        m_sFile = vbNullString
                    End If
                    lblTitle.Text = m_sFile
                End If
            Case "ZOOM"
                cCyrazo1.Command = Cyrazo_ZOOMWINDOW
            Case "PREVIOUS"
                cCyrazo1.Command = Cyrazo_ZOOMPREV
            Case "ALL"
                cCyrazo1.Command = Cyrazo_ZOOMALL
            Case "EXTENDS"
                cCyrazo1.Command = Cyrazo_ZoomExtends
        End Select
    End Sub
    Public Sub Initialize(ByRef frmParentMDI As Form)
    End Sub
    ''' <summary>
    ''' Builds the viewer's context menu. Each caption comes from the translator with an English
    ''' fallback when the text is empty. The four zoom entries sit under one Zoom parent item that
    ''' has no tag, so clicking the parent matches no case in m_cMenu_ItemClicked. On Error Resume
    ''' Next lets a missing bitmap skip that assignment instead of aborting the whole menu.
    ''' </summary>
    Private Sub pInitPopupMenu()
        On Error Resume Next
        m_cMenu = New ContextMenuStrip
        Dim stxt As String
        Dim item As ToolStripMenuItem
        With m_cMenu
            stxt = g_oTranslator.GetText("EDIT")
            If stxt = vbNullString Then stxt = "Edit"
            item = New ToolStripMenuItem(stxt)
            item.Tag = "EDIT"
            .Items.Add(item)

            stxt = g_oTranslator.GetText("DELETE")
            If stxt = vbNullString Then stxt = "Delete"
            item = New ToolStripMenuItem(stxt)
            item.Tag = "DELETE"
            item.Image = Image.FromFile(g_ContextMenuImagePath & "erase.bmp")
            .Items.Add(item)
            .Items.Add("-")
            stxt = g_oTranslator.GetText("ZOOM_MENU")
            If stxt = vbNullString Then stxt = "Zoom"
            item = New ToolStripMenuItem(stxt)
            item.Image = Image.FromFile(g_ContextMenuImagePath & "magnify.bmp")

            stxt = g_oTranslator.GetText("ZOOM")
            If stxt = vbNullString Then stxt = "Zoom"
            Dim child As New ToolStripMenuItem(stxt)
            child.Tag = "ZOOM"
            child.Image = Image.FromFile(g_ContextMenuImagePath & "zoom.bmp")
            item.DropDownItems.Add(child)

            stxt = g_oTranslator.GetText("PREVIOUS")
            If stxt = vbNullString Then stxt = "Previous"
            child = New ToolStripMenuItem(stxt)
            child.Tag = "PREVIOUS"
            child.Image = Image.FromFile(g_ContextMenuImagePath & "previous.bmp")
            item.DropDownItems.Add(child)

            stxt = g_oTranslator.GetText("ZOOMALL")
            If stxt = vbNullString Then stxt = "Zoom all"
            child = New ToolStripMenuItem(stxt)
            child.Tag = "ALL"
            child.Image = Image.FromFile(g_ContextMenuImagePath & "all.bmp")
            item.DropDownItems.Add(child)

            stxt = g_oTranslator.GetText("EXTENDS")
            If stxt = vbNullString Then stxt = "Extends"
            child = New ToolStripMenuItem(stxt)
            child.Tag = "EXTENDS"
            child.Image = Image.FromFile(g_ContextMenuImagePath & "extends.bmp")
            item.DropDownItems.Add(child)

            .Items.Add(item)
        End With
    End Sub
    Public ReadOnly Property File() As String
        Get
            File = m_sFile
        End Get
    End Property


    ''' <summary>
    ''' Runs once per showing. KeyPreview lets frmLibraries_KeyPress see Escape before the focused
    ''' control does.
    ''' </summary>
    Private Sub frmLibraries_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim frmDialog As Form = Me
        ChangeControlsFont(frmDialog)
        Me.KeyPreview = True
        TXT_Scale.Text = "1.0"
        TXT_Angle.Text = "0.0"
        Dim s As String
        Dim t As String
        t = g_oTranslator.GetText("LIBRARIES")
        If t <> vbNullString Then Text = t
        ' Each button and label stores its translation key in Tag; a caption is replaced only when
        ' the translator returns non-empty text.
        s = CStr(cmdOK.Tag)
        t = g_oTranslator.GetText(s)
        If Len(t) Then cmdOK.Text = t
        s = CStr(cmdCancel.Tag)
        t = g_oTranslator.GetText(s)
        If Len(t) Then cmdCancel.Text = t
        s = CStr(Label_Angle.Tag)
        t = g_oTranslator.GetText(s)
        If Len(t) Then Label_Angle.Text = t
        s = CStr(Label_Scale.Tag)
        t = g_oTranslator.GetText(s)
        If Len(t) Then Label_Scale.Text = t
        ' From here on, a failure in menu building or viewer setup is skipped so the form still
        ' opens.
        On Error Resume Next
        pInitPopupMenu()
        ' Paired with EndCyrazo in FormClosed.
        cCyrazo1.StartCyrazo()
        InitCyrazoLanguage(cCyrazo1)
        cCyrazo1.LoadPalette(g_sPaletteFile)
        ' g_CYRAZOBackColor holds an OLE colour as text; Val turns it into a number, and
        ' non-numeric text gives 0.
        cCyrazo1.BackColor = ColorTranslator.FromOle(CInt(Val(g_CYRAZOBackColor)))
        cCyrazo1.LockEdit = True
        cCyrazo1.SetCyrazoProperty(CyrazoZoomOnWhel, True)

        ' The tree is built only after the image list is attached and the root folder is set,
        ' because pInitTree reads both.
        m_cIml = New ImageList
        m_cIml.ImageSize = New Size(16, 16)
        tvwDirs.ImageList = m_cIml
        m_sRootFolder = g_sOptDir & "Libraries\"
        pInitTree()
        On Error Resume Next
    End Sub


    Private Sub cmdZoomAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZoomAll.Click
        cCyrazo1.Command = Cyrazo_ZOOMALL
    End Sub

    Private Sub cmdZoomPrev_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZoomPrev.Click
        cCyrazo1.Command = Cyrazo_ZOOMPREV
    End Sub

    Private Sub cmdZoomExtends_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZoomExtends.Click
        cCyrazo1.Command = Cyrazo_ZoomExtends
    End Sub

    Private Sub cmdZoomWindow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZoomWindow.Click
        cCyrazo1.Command = Cyrazo_ZOOMWINDOW
    End Sub

    ''' <summary>
    ''' Clearing m_sFile makes File return empty, and m_fOk stays False.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        m_sFile = vbNullString
        Me.Close()
    End Sub

    ''' <summary>
    ''' Val reads the leading number of each box, so "1.5x" gives 1.5 and text with no number gives
    ''' 0.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        m_fOk = True
        m_Angle = Val(TXT_Angle.Text)
        m_Scale = Val(TXT_Scale.Text)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The dialog result is not checked; any non-empty SelectedPath becomes the new root and
    ''' rebuilds the tree.
    ''' </summary>
    Private Sub cmdFolderBrowser_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFolderBrowser.Click
        Dim sTitle As String
        sTitle = g_oTranslator.GetText("SELECT_LIBRARIES_FOLDER")
        If sTitle = vbNullString Then sTitle = "Select libraries folder"
        With FolderBrowserDialog1
            .ShowNewFolderButton = False
            .Description = sTitle
            .ShowDialog()
        End With
        If FolderBrowserDialog1.SelectedPath <> vbNullString Then
            m_sRootFolder = FolderBrowserDialog1.SelectedPath
            pInitTree()
        End If
    End Sub

    ''' <summary>
    ''' Ends the viewer session begun in Load and drops the menu reference.
    ''' </summary>
    Private Sub frmLibraries_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        cCyrazo1.EndCyrazo()
        m_cMenu = Nothing
    End Sub


    ''' <summary>
    ''' Loads a preview when a leaf node is selected. Nodes with children return at once, which
    ''' covers folders and any entry still holding its "Unexpanded" placeholder. Any runtime error
    ''' jumps to L21, so the wait cursor is always reset.
    ''' </summary>
    Private Sub tvwDirs_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwDirs.AfterSelect
        On Error GoTo L21
        If tvwDirs.SelectedNode.Nodes.Count > 0 Then
            Exit Sub
        End If
        Dim sFilename As String = tvwDirs.SelectedNode.Name
        ' Strips the "ID:" prefix at the first colon, which leaves a drive colon intact. Example:
        ' "12:C:\Lib\a.dxf" has its colon at 3 and length 15, so Right keeps 12 characters,
        ' "C:\Lib\a.dxf".
        sFilename = VB.Right(sFilename, Len(sFilename) - InStr(1, sFilename, ":"))
        m_sFile = vbNullString
        lblTitle.Text = vbNullString
        ' State is reset before the existence check, so a missing file leaves an empty viewer, an
        ' empty title and no current file.
        cCyrazo1.DeleteAllItems()
        If IsFile(sFilename) = False Then GoTo L21
        m_sFile = sFilename
        lblTitle.Text = m_sFile
        Dim sExt As String
        sExt = UCase(System.IO.Path.GetExtension(sFilename))
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        ' Extensions are compared in upper case. .DWG and .PNG are listed by pIsExtValid but have
        ' no branch here, so nothing is loaded for them.
        Select Case sExt
            Case ".AVX"
                cCyrazo1.filename = sFilename
            Case ".BMP", ".WMF", ".JPG"
                ImportPicture(sFilename)
            Case ".XML"
                ImportXML(sFilename)
            Case ".DXF"
                ImportDXF(sFilename)
            Case ".BLK"
                ImportBLK(sFilename)
            Case ".SVG"
                ImportSVG(sFilename)
            Case ".PLT"
                ImportPLT(sFilename)
            Case ".PCX"
                ImportPCX(sFilename)
            Case ".AVI"
                ImportAVI(sFilename)
        End Select
        ' Source files are converted once: when no .AVX with the same base name exists, the viewer
        ' content is saved as one (only if MaxItems > 0) and the source file is then deleted; with
        ' nothing imported it is kept. If an .AVX sibling already exists, the source is kept and
        ' this step is skipped.
        If sExt <> ".AVX" Then
            ' Assumes a three-letter extension. Example: "C:\Lib\a.dxf" becomes "C:\Lib\a.AVX".
            Dim sAVX_File As String = Mid(sFilename, 1, Len(sFilename) - 4) & ".AVX"
            If Not IsFile(sAVX_File) Then
                If cCyrazo1.MaxItems > 0 Then
                    cCyrazo1.SaveAs(Mid(sFilename, 1, Len(sFilename) - 4) & ".AVX")
                    ' The drawing made takes the source's place as the file picked.
                    m_sFile = sAVX_File
                    ' lblTitle still shows the source name although m_sFile now points to the
                    ' saved .AVX.
                    DeleteFile(sFilename)
                End If
            End If
        End If
L21:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub


    Private Sub tvwDirs_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvwDirs.BeforeExpand
        On Error GoTo L0
        If InStr(e.Node.FirstNode.Name, "TODO:") <> 1 Then
            GoTo L0
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        e.Node.FirstNode.Remove()
        Dim nodx As TreeNode
        Dim Dirs() As String
        Dim sFilename As String
        Dim nodes As TreeNodeCollection = e.Node.Nodes
        sFilename = e.Node.Name
        Dim Ind As Integer
        Ind = InStr(sFilename, ":")
        ' Same prefix strip as in AfterSelect, using Mid after the first colon.
        sFilename = Mid(sFilename, Ind + 1)
        Dirs = Directory.GetDirectories(sFilename)
        Dim sExt As String
        Dim diCurrent As New System.IO.DirectoryInfo(sFilename)
        Dim fsis As System.IO.FileSystemInfo() = diCurrent.GetFileSystemInfos()
        Dim fsi As FileSystemInfo
        ' Both folders and files are listed. Entries with a recognised extension become leaves;
        ' every other entry, folders included, gets an "Unexpanded" placeholder so it shows an
        ' expand box and is filled on demand.
        For Each fsi In fsis
            sExt = Path.GetExtension(fsi.Name)
            If pIsExtValid(sExt) Then
                ' Each added node and each placeholder takes its own ID, so one unknown entry uses
                ' two IDs.
                m_lID = m_lID + 1
                sFilename = CStr(m_lID) & ":" & fsi.FullName
                nodx = nodes.Add(sFilename, fsi.Name, m_cIml.Images.IndexOfKey(fsi.FullName))
            Else
                m_lID = m_lID + 1
                sFilename = CStr(m_lID) & ":" & fsi.FullName
                nodx = nodes.Add(sFilename, fsi.Name, m_cIml.Images.IndexOfKey(fsi.FullName))
                m_lID = m_lID + 1
                nodx.Nodes.Add("TODO:" & m_lID, "Unexpanded")
            End If
        Next
        ' Sorts the whole tree, not just the new children, so the new entries appear in order.
        e.Node.TreeView.Sort()
L0:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Appends an .AVX drawing at the lower corner reported by GetBoundsDrawing. Redraw is switched
    ''' off during the add and back on afterwards. On success it returns True and sets viewer
    ''' command 50.
    ''' </summary>
    Private Function ImportAVX(ByRef sAVXFile As String) As Boolean
        If Not IsFile(sAVXFile) Then Exit Function
        Dim x1 As Single, x2 As Single, LayerIndex As Single, ItemIndex As Single, y1 As Single, y2 As Single
        Dim Layers() As String
        Dim xTrans As Single, yTrans As Single
        ' Every Import function recalculates the drawing bounds first, so the new item is placed
        ' relative to what the viewer already holds.
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(x1, y1, LayerIndex, x2, y2, ItemIndex)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If cCyrazo1.Add_AVX(sAVXFile, x1, y1, LayerIndex, Layers, xTrans, yTrans) Then
            ImportAVX = True
            cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function

    ''' <summary>
    ''' Adds a bitmap or metafile at (x1, y1), sized by GetPictureSize. Example: at (0, 0) a 200 by
    ''' 100 picture fills the box (0,0)-(200,100). It returns False without touching the viewer when
    ''' the file is missing or its size cannot be read.
    ''' </summary>
    Private Function ImportPicture(ByRef sPictureFile As String) As Boolean
        Dim x1 As Single, x2 As Single, nLayer As Single, ItemIndex As Single, y1 As Single, y2 As Single
        Dim LayerIndex As Integer
        Dim Layers() As String
        Dim bSetBounds(1) As String
        Dim nwidth As Single
        Dim nheight As Single
        Dim Width As Integer = 8
        LayerIndex = 0
        Dim Color As Short
        If Not IsFile(sPictureFile) Then Exit Function
        If cCyrazo1.GetPictureSize(sPictureFile, nwidth, nheight) = False Then
            Exit Function
        End If
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(x1, y1, nLayer, x2, y2, ItemIndex)
        ' Add_Picture takes the path in element 1 of this two-item array; element 0 stays unset.
        bSetBounds(1) = sPictureFile
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If cCyrazo1.Add_Picture(bSetBounds, x1, y1, x1 + nwidth, y1 + nheight, LayerIndex, Layers, Color, Width) Then
            ImportPicture = True
            cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same pattern as ImportAVX for XML, passing only the insert point and layer.
    ''' </summary>
    Private Function ImportXML(ByRef sXmlFile As String) As Boolean
        If Not IsFile(sXmlFile) Then Exit Function
        Dim x1 As Single, x2 As Single, LayerIndex As Single, ItemIndex As Single, y1 As Single, y2 As Single
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(x1, y1, LayerIndex, x2, y2, ItemIndex)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If cCyrazo1.Add_XML(sXmlFile, x1, y1, LayerIndex) Then
            ImportXML = True
            cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same pattern for DXF; the empty string and three False flags are passed as they stand.
    ''' </summary>
    Private Function ImportDXF(ByRef sDXFFile As String) As Boolean
        If Not IsFile(sDXFFile) Then Exit Function
        Dim x1 As Single, x2 As Single, LayerIndex As Single, ItemIndex As Single, y1 As Single, y2 As Single
        Dim Layers() As String
        Dim varFile As Object
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(x1, y1, LayerIndex, x2, y2, ItemIndex)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If cCyrazo1.Add_DXF(sDXFFile, "", x1, y1, LayerIndex, Layers, False, False, False, varFile) Then
            ImportDXF = True
            cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same pattern for SVG.
    ''' </summary>
    Private Function ImportSVG(ByRef sSVGFile As String) As Boolean
        If Not IsFile(sSVGFile) Then Exit Function
        Dim x1 As Single, x2 As Single, LayerIndex As Single, ItemIndex As Single, y1 As Single, y2 As Single
        Dim Layers() As String
        Dim varFile As Object
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(x1, y1, LayerIndex, x2, y2, ItemIndex)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If cCyrazo1.Add_SVG(sSVGFile, x1, y1, LayerIndex, Layers, varFile) Then
            ImportSVG = True
            cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same pattern for PLT.
    ''' </summary>
    Private Function ImportPLT(ByRef sPLTFile As String) As Boolean
        If Not IsFile(sPLTFile) Then Exit Function
        Dim x1 As Single, x2 As Single, LayerIndex As Single, ItemIndex As Single, y1 As Single, y2 As Single
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(x1, y1, LayerIndex, x2, y2, ItemIndex)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If cCyrazo1.Add_PLT(sPLTFile, x1, y1, LayerIndex) Then
            ImportPLT = True
            cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function

    ''' <summary>
    ''' Same pattern for PCX, except that success is judged by a non-zero return instead of a
    ''' Boolean.
    ''' </summary>
    Private Function ImportPCX(ByRef sPCXFile As String) As Boolean
        If Not IsFile(sPCXFile) Then Exit Function
        Dim x1 As Single, x2 As Single, LayerIndex As Single, ItemIndex As Single, y1 As Single, y2 As Single
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(x1, y1, LayerIndex, x2, y2, ItemIndex)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Add_PCX returns the new picture's handle, 0 when nothing was added.
        If cCyrazo1.Add_PCX(sPCXFile, x1, y1) <> 0 Then
            ImportPCX = True
            cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function
    ''' <summary>
    ''' Same pattern for AVI.
    ''' </summary>
    Private Function ImportAVI(ByRef sAVIFile As String) As Boolean
        If Not IsFile(sAVIFile) Then Exit Function
        Dim x1 As Single, x2 As Single, LayerIndex As Single, ItemIndex As Single, y1 As Single, y2 As Single
        Dim Layers() As String
        cCyrazo1.CalcBoundsDrawing()
        cCyrazo1.GetBoundsDrawing(x1, y1, LayerIndex, x2, y2, ItemIndex)
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The clip goes into the fixed box (5,5)-(15,15). The bounds read above are not used.
        ' Add_AVI returns the new item's handle, 0 when nothing was added.
        If cCyrazo1.Add_AVI(sAVIFile, 5.0!, 5.0!, 15.0!, 15.0!, 0, Layers, 0) <> 0 Then
            ImportAVI = True
            cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function

    ''' <summary>
    ''' ParsePath fills sName and sExt from the path; sName is given to DirsSet and sExt to
    ''' Add_Block. The function returns True and sets command 50 whatever Add_Block does, as long as
    ''' the file exists.
    ''' </summary>
    Private Function ImportBLK(ByRef sBLKFile As String) As Boolean
        If Not IsFile(sBLKFile) Then Exit Function
        Dim sName As String, sExt As String
        cCyrazo1.AutoRedraw = False
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ParsePath(sBLKFile, sName, sExt, "")
        cCyrazo1.DirsSet("", "", sName, "")
        cCyrazo1.Add_Block(sExt, 0, 0, 0)
        ImportBLK = True
        cCyrazo1.Command = CType(50, Cyrazo.CyrazoCommand)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        cCyrazo1.AutoRedraw = True
    End Function

    ''' <summary>
    ''' Case-insensitive check against the extensions shown as leaves; an empty extension, as most
    ''' folders have, returns False.
    ''' </summary>
    Private Function pIsExtValid(ByRef sExt As String) As Boolean
        Select Case UCase(sExt)
            Case ".BMP", ".WMF", ".JPG", ".XML", ".DXF", ".DWG", ".AVX", ".BLK", ".SVG", ".PLT", ".PCX", ".AVI", ".PNG"
                pIsExtValid = True
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds the tree from m_sRootFolder. It keeps one root node with a placeholder child and
    ''' then expands it, which raises BeforeExpand to fill the first level.
    ''' </summary>
    Private Sub pInitTree()
        tvwDirs.Nodes.Clear()
        ' When the folder is missing, the root becomes g_sOptDir itself, and a Libraries folder is
        ' created beneath it.
        If Not System.IO.Directory.Exists(m_sRootFolder) Then
            m_sRootFolder = g_sOptDir
            System.IO.Directory.CreateDirectory(m_sRootFolder & "\Libraries")
        End If
        Dim nodx As TreeNode
        m_lID = m_lID + 1
        Dim sFileName As String = CStr(m_lID) & ":" & m_sRootFolder
        Dim dir1 As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(m_sRootFolder)
        nodx = tvwDirs.Nodes.Add(sFileName, dir1.Name, m_cIml.Images.IndexOfKey(m_sRootFolder))
        m_lID = m_lID + 1
        nodx.Nodes.Add("TODO:" & m_lID, "Unexpanded")
        nodx.Expand()
    End Sub

    ''' <summary>
    ''' Escape closes the form without touching m_sFile, so unlike Cancel the last previewed path
    ''' stays readable through File. Setting KeyAscii to 0 marks the key handled; all other keys
    ''' pass through unchanged.
    ''' </summary>
    Private Sub frmLibraries_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                KeyAscii = 0
                Me.Close()
        End Select
        eventArgs.KeyChar = Chr(KeyAscii)
        If (KeyAscii = 0) Then
            eventArgs.Handled = True
        End If
    End Sub
End Class
