#Region "Imports"
Option Strict Off
Option Explicit On

Imports System.io
Imports System.Math
Imports VB = Microsoft.VisualBasic
#End Region

Partial Friend Class cGeometry

    Dim oMath As New avMath.cCyrazoMath
    Dim u() As Single

#Region "Types"
    ''' <summary>
    ''' Many routines here take a parameter named Pi, which hides this constant inside them; there
    ''' Pi is the point array.
    ''' </summary>
    Private Const Pi As Double = 3.14159265358979

    Private Structure CadPoint
        Dim X As Single
        Dim Y As Single
        Dim Layer As CADLayer
    End Structure
    Private Structure CADLayer
        Dim ID As Short ' Progressivo
        Dim Name As String ' Nome
        Dim Color As Integer ' Colore
        Dim Width As Short ' Larghezza
        Dim style As Short ' Tipo di linea
        Dim Mode As Short ' Modalit… di disegno (xor/and)
        Dim FontName As String ' Carattere associato
        Dim Frozen As Boolean ' Congelatura
        Dim Locked As Boolean ' Bloccaggio
        Dim Hidden As Boolean ' Visibilit…
    End Structure
    Private Structure CadLine
        Dim P1 As cGeometry.CadPoint
        Dim P2 As cGeometry.CadPoint
        Dim Layer As CADLayer
    End Structure
    Private Structure CadArc
        Dim Center As cGeometry.CadPoint
        Dim Radius As Single
        Dim Angle1 As Single
        Dim Angle2 As Single
        Dim Layer As CADLayer
    End Structure
    Private Structure CadEllipse
        Dim F1 As cGeometry.CadPoint
        Dim F2 As cGeometry.CadPoint
        Dim P1 As cGeometry.CadPoint
        Dim Angle1 As Single
        Dim Angle2 As Single
        Dim NumPoints As Short
        Dim Layer As CADLayer
    End Structure
    Private Structure CadSpline
        Dim Vertex() As cGeometry.CadPoint
        Dim Layer As CADLayer
    End Structure
    Private Structure CadPolyLine
        Dim Vertex() As CadPoint
        Dim Layer As CADLayer
    End Structure
    Private Structure CadFace
        ''' <summary>
        ''' VBFixedArray only records the size for file I/O; Initialize must be called to allocate
        ''' the three vertices before use.
        ''' </summary>
        <VBFixedArray(2)> Dim Vertex() As CadPoint
        Dim Layer As CADLayer
        Public Sub Initialize()
            ReDim Vertex(2)
        End Sub
    End Structure
    Private Structure CadText
        Dim Start As CadPoint
        Dim Size As Single
        Dim Angle As Single
        Dim Text As String
        Dim Length As Single
        Dim Layer As CADLayer
    End Structure
    Private Structure CadInsert
        Dim Name As String
        Dim ScaleX As Single
        Dim ScaleY As Single
        Dim Angle As Single
        Dim Base As cGeometry.CadPoint
        Dim Layer As CADLayer
    End Structure
    Private Structure Geometry
        Dim Name As String
        Dim Points() As cGeometry.CadPoint
        Dim Lines() As cGeometry.CadLine
        Dim Arcs() As cGeometry.CadArc
        Dim Ellipses() As cGeometry.CadEllipse
        Dim Splines() As cGeometry.CadSpline
        Dim PolyLines() As cGeometry.CadPolyLine
        Dim Text() As cGeometry.CadText
        Dim Inserts() As cGeometry.CadInsert
        Dim Faces() As cGeometry.CadFace
    End Structure
    Private Structure KeySet
        Dim Key As String
        Dim Value As Object
    End Structure
    Private Structure DataSet
        Dim Type As String
        Dim Data() As cGeometry.KeySet
    End Structure
    Private Structure SelSet
        Dim Type As String
        Dim Index As Short
    End Structure
#End Region
#Region "Drawing CADSpline"
    Private Sub ZZ_OLD_DrawCadSpline(ByRef Canvas As PictureBox, ByRef MySPline As cGeometry.CadSpline, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = Nothing)

        ' Draws a CADSpline into Canvas with the specified Mode,Color,Type & Width
        Dim I, J As Single
        Dim X, Y, X0, Y0 As Single
        Dim S As Single
        Dim B As Single ' B-Spline Base
        Dim N As Short

        If Width = 0 Then Width = MySPline.Layer.Width
        If Color = -1 Then Color = MySPline.Layer.Color

        N = UBound(MySPline.Vertex)

        ' Fewer than three vertices draw nothing.
        If N < 2 Then Exit Sub

        S = 0.025

        ' Y is negated so points with Y growing upward appear correctly on a control whose Y grows
        ' downward.
        PictureBox_PSet(Canvas, Drawing.ColorTranslator.FromOle(Color), MySPline.Vertex(0).X, -MySPline.Vertex(0).Y)
        X0 = MySPline.Vertex(0).X : Y0 = MySPline.Vertex(0).Y

        ' Accumulated Single steps of 0.025 can stop just short of 1, so the final vertex is drawn
        ' separately after the loop.
        For I = 0 To 1 Step +S
            X = 0 : Y = 0
            For J = 0 To N Step +1
                ' Bernstein weight C(N,J)*I^J*(1-I)^(N-J); every vertex affects every point of the
                ' curve.
                B = sBlend(J, N, I)
                X = X + MySPline.Vertex(J).X * B
                Y = Y + MySPline.Vertex(J).Y * B
            Next J
            PictureBox_DrawLine(Canvas, Drawing.ColorTranslator.FromOle(Color), CInt(MySPline.Layer.style), CInt(Width), X0, -Y0, X, -Y)
            X0 = X : Y0 = Y
        Next I

        PictureBox_DrawLine(Canvas, Drawing.ColorTranslator.FromOle(Color), CInt(MySPline.Layer.style), CInt(Width), X0, -Y0, MySPline.Vertex(N).X, -MySPline.Vertex(N).Y)

    End Sub

    Private Sub DrawCadSpline(ByRef Canvas As PictureBox, ByRef MySPline As cGeometry.CadSpline, Optional ByVal Mode As Short = 13, Optional ByVal Color As Integer = -1, Optional ByVal Width As Short = Nothing)

        ' Draws a CADSpline into Canvas with the specified Mode,Color,Type & Width
        Dim N As Short
        Dim M As Short
        Dim Pol() As CadPoint

        If Width = 0 Then Width = MySPline.Layer.Width
        If Color = -1 Then Color = MySPline.Layer.Color

        SplinePoints(MySPline, Pol)
        M = UBound(Pol)
        For N = 1 To M Step +1
            PictureBox_DrawLine(Canvas, Drawing.ColorTranslator.FromOle(Color), CInt(MySPline.Layer.style), CInt(Width), Pol(N - 1).X, -Pol(N - 1).Y, Pol(N).X, -Pol(N).Y)
        Next

    End Sub

    Private Function sBlend(ByRef K As Object, ByRef n As Object, ByRef u As Object)

        ' Extracts a Spline blend value (Used for Splines drawing)
        Dim M As Object
        ' With sFunct(4,2) = 6 and u = 0.5, the blend is 6*0.25*0.25 = 0.375.
        M = sFunct(n, K) * u ^ K * (1 - u) ^ (n - K)
        sBlend = M
    End Function

    ''' <summary>
    ''' Both 0 and 1 return 1, ending the recursion.
    ''' </summary>
    Private Function Factorial(ByRef n As Object)
        If n = 1 Or n = 0 Then
            Factorial = 1
        Else
            Factorial = n * (Factorial(n - 1))
        End If
    End Function
    ''' <summary>
    ''' Binomial coefficient n!/(r!(n-r)!), e.g. sFunct(4,2) = 24/(2*2) = 6.
    ''' </summary>
    Private Function sFunct(ByRef n As Object, ByRef r As Object)
        Dim X As Object
        Dim Y As Object
        X = Factorial(n)
        Y = Factorial(r) * Factorial(n - r)
        sFunct = X / Y
    End Function
#End Region

#Region "Drawing Splines"
    Private Sub Bezier_C(ByRef Pi() As CadPoint, ByRef Pc() As CadPoint)

        ' Esegue l'interpolazione di una curva di Bezier definita da NPI+1 punti Pi;
        ' il risultato Š costituito da NDiv coppie di coordinate (Pc)
        '
        ' NPI+1 > Input CadPoints
        ' NDiv  > Output Points

        Dim NPI As Integer
        Dim NDiv As Integer
        Dim I As Integer
        Dim K As Integer
        Dim t As Double
        Dim B As Double

        NPI = UBound(Pi)
        NDiv = UBound(Pc)

        For I = 0 To NDiv
            ' t covers 0 to 1 inclusive; VB gives 0^0 = 1, so the end terms keep full weight. NDiv
            ' must be at least 1.
            t = I / NDiv
            Pc(I).X = 0 : Pc(I).Y = 0
            For K = 0 To NPI
                B = Prodotto(NPI, K + 1) * t ^ K * (1 - t) ^ (NPI - K) / Prodotto(NPI - K)
                Pc(I).X = Pc(I).X + Pi(K).X * B
                Pc(I).Y = Pc(I).Y + Pi(K).Y * B
            Next K
        Next I
    End Sub

    Private Sub Bezier(ByRef Pi() As CadPoint, ByRef Pc() As CadPoint)

        ' Esegue l'interpolazione di una curva di Bezier definita da NPI+1 punti Pi;
        ' il risultato Š costituito da NDiv coppie di coordinate (Pc).
        ' NPI+1 > Input CadPoints
        ' NDiv  > Output Points

        Dim NPI As Integer
        Dim NDiv As Integer
        Dim I As Integer
        Dim K As Integer
        Dim t As Double
        Dim t2 As Double
        Dim t3 As Double
        Dim tp As Double
        Dim B As Double

        NPI = UBound(Pi)
        NDiv = UBound(Pc)

        Pc(0).X = Pi(0).X
        Pc(0).Y = Pi(0).Y
        For I = 1 To NDiv - 1
            t3 = I / NDiv : t2 = 1 : t = 1 - t3
            tp = t ^ NPI
            Pc(I).X = 0 : Pc(I).Y = 0
            For K = 0 To NPI
                B = Prodotto(NPI, K + 1) * t2 * tp / Prodotto(NPI - K)
                Pc(I).X = Pc(I).X + Pi(K).X * B
                Pc(I).Y = Pc(I).Y + Pi(K).Y * B
                t2 = t2 * t3
                tp = tp / t
            Next K
        Next I
        Pc(NDiv).X = Pi(NPI).X
        Pc(NDiv).Y = Pi(NPI).Y
    End Sub

    Private Sub Bezier_P(ByRef Pi() As CadPoint, ByRef Pc() As CadPoint)

        ' Esegue l'interpolazione di una curva di Bezier definita da NPI+1 punti Pi;
        ' il risultato Š costituito da NDiv coppie di coordinate (Pc).
        ' NPI+1 > Input CadPoints
        ' NDiv  > Output Points

        Dim NPI As Integer
        Dim NDiv As Integer
        Dim I As Integer
        Dim K As Integer
        Dim j As Integer
        Dim J1 As Integer
        Dim J2 As Integer
        Dim t As Double
        Dim t1 As Double
        Dim t2 As Double
        Dim B As Double

        NPI = UBound(Pi)
        NDiv = UBound(Pc)

        ' The loop stops at NDiv-1 so 1-t never reaches 0 in the division below; the last point is
        ' copied from Pi(NPI).
        For I = 0 To NDiv - 1
            t = I / NDiv : t2 = 1 : t1 = (1 - t) ^ NPI
            Pc(I).X = 0 : Pc(I).Y = 0
            For K = 0 To NPI
                j = NPI : J1 = K : J2 = NPI - K
                B = t2 * t1
                t2 = t2 * t
                t1 = t1 / (1 - t)
                ' Multiplies in NPI! while dividing out K! and (NPI-K)! in the same pass, so B
                ' stays near the size of the final binomial instead of building the full factorial
                ' first.
                Do While j >= 1
                    B = B * j
                    j = j - 1
                    If J1 > 1 Then
                        B = B / J1
                        J1 = J1 - 1
                    End If
                    If J2 > 1 Then
                        B = B / J2
                        J2 = J2 - 1
                    End If
                Loop
                Pc(I).X = Pc(I).X + Pi(K).X * B
                Pc(I).Y = Pc(I).Y + Pi(K).Y * B
            Next K
        Next I
        Pc(NDiv).X = Pi(NPI).X
        Pc(NDiv).Y = Pi(NPI).Y
    End Sub

    ''' <summary>
    ''' Returns N1*(N1+1)*...*N2, or 1 when N1 &gt; N2. With the default N1 = 2 it is N2!, e.g.
    ''' Prodotto(4) = 24. Prodotto(NPI, K+1) is NPI!/K!, so Prodotto(3, 2)/Prodotto(2) = 6/2 = 3,
    ''' the binomial for NPI = 3, K = 1.
    ''' </summary>
    Private Function Prodotto(ByVal N2 As Integer, Optional ByVal N1 As Integer = 2) As Double
        ' Esegue il prodotto dei numeri interi compresi fra N1 e N2
        '
        ' N1: Numero Iniziale o 2 = default
        ' N2: Numero Finale

        Dim N As Integer
        Prodotto = 1
        For N = N1 To N2
            Prodotto = Prodotto * N
        Next N
    End Function

    Private Sub B_Spline(ByRef Pi() As CadPoint, ByVal NK As Integer, ByRef Pc() As CadPoint)

        ' Esegue l'interpolazione di una curva B_Spline definita da NPI+1 punti Pi
        ' Il risultato Š costituito da NDiv coppie di coordinate (Pc)

        Dim NPI As Integer
        Dim NDiv As Integer
        Dim I As Integer
        Dim J As Integer
        Dim t As Double
        Dim t2 As Double
        Dim B() As Double
        Dim Eps As Double

        Eps = 0.0000001
        NPI = UBound(Pi)
        NDiv = UBound(Pc)
        t2 = NPI - NK + 2
        Pc(0).X = Pi(0).X : Pc(0).Y = Pi(0).Y
        For I = 1 To NDiv - 1
            ' t runs strictly inside the knot range from 0 to t2; the endpoints are copied from
            ' Pi(0) and Pi(NPI).
            t = I / NDiv * t2
            If Abs(t - (NPI + NK - 2)) <= Eps Then
                Pc(I).X = Pi(NPI).X
                Pc(I).Y = Pi(NPI).Y
            Else
                B_Basis(NPI, t, NK, B)
                Pc(I).X = 0 : Pc(I).Y = 0
                For J = 0 To NPI
                    Pc(I).X = Pc(I).X + B(J) * Pi(J).X
                    Pc(I).Y = Pc(I).Y + B(J) * Pi(J).Y
                Next J
            End If
        Next I
        Pc(NDiv).X = Pi(NPI).X
        Pc(NDiv).Y = Pi(NPI).Y
    End Sub

    Private Sub B_Basis(ByVal NPI_1 As Integer, ByVal ut As Double, ByVal K As Integer, _
    ByRef bn() As Double)
        Dim I As Integer
        Dim R As Integer
        Dim d1 As Double
        Dim d2 As Double
        Dim n1 As Double
        Dim n2 As Double
        Dim NL As Integer
        Dim B() As Object
        ' Both arrays go one past NPI_1 so B(I+1) can be read at I = NPI_1; that extra slot stays
        ' 0.
        ReDim bn(NPI_1 + 1)
        ReDim B(NPI_1 + 1)
        Dim U(NPI_1 + K + 1)

        ' Open uniform knot vector with K repeated values at each end. For NPI_1 = 4, K = 3 it is
        ' 0,0,0,1,2,3,3,3,3; the top value 3 equals NPI-NK+2, the t2 range used by B_Spline.
        NL = NPI_1 + K + 1

        For I = 0 To NL

            If I < K Then
                U(I) = 0#
            End If

            If I >= K And I <= NPI_1 Then
                U(I) = CDbl(I - K + 1)
            End If

            If I > NPI_1 Then
                U(I) = CDbl(NPI_1 - K + 2)
            End If

        Next

        'NB
        'Non possiamo proseguire dividendo per zero
        'Prosecuzione del Calcolo delle Funzioni di Base
        'Inizializzazione

        For I = 0 To NPI_1
            B(I) = 0#
            ' Spans are half-open, so ut equal to the last knot gets no nonzero basis value;
            ' B_Spline copies the end point instead of evaluating there.
            If (ut >= U(I)) And (ut < U(I + 1)) Then B(I) = 1#
            If (U(I) = 0#) And (U(I + 1) = 0#) Then B(I) = 0#
        Next
        ' Cox-de Boor recursion up to order K (degree K-1); a zero-length knot span gives a zero
        ' term instead of a division by zero.
        For R = 2 To K
            For I = 0 To NPI_1
                d1 = (ut - U(I)) * B(I)
                d2 = U(I + R - 1) - U(I)
                If d2 = 0 Then
                    n1 = 0
                Else
                    n1 = d1 / d2
                End If
                d1 = (U(I + R) - ut) * B(I + 1)
                d2 = U(I + R) - U(I + 1)
                If d2 = 0 Then
                    n2 = 0
                Else
                    n2 = d1 / d2
                End If

                bn(I) = n1 + n2

            Next
            For I = 0 To NPI_1
                B(I) = bn(I)
            Next
        Next
    End Sub

    Private Sub C_Spline(ByRef Pi() As CadPoint, ByRef Pc() As CadPoint)
        ' Esegue l'interpolazione di una curva C_Spline definita da NPI+1 punti Pi
        '
        ' NPI+1 > Input CadPoints
        ' NDiv  > Output Points
        '
        ' Il risultato Š costituito da NDiv coppie di coordinate (Pc)
        '
        ' I coefficienti di interpolazione sono ovviamente valutati
        ' chiamando la funzione Find_CCof(Pi,NPI+1,cof)
        '
        ' variables:

        Dim cof(,) As CadPoint
        Dim Pun As Double
        Dim NPI As Integer
        Dim NDiv As Integer
        Dim I As Integer
        Dim INTERV As Integer
        Dim LI As Double
        Dim t As Double

        NPI = UBound(Pi)
        NDiv = UBound(Pc)
        Find_CCof(Pi, NPI + 1, cof)
        Pc(0).X = Pi(0).X
        Pc(0).Y = Pi(0).Y
        For I = 1 To NDiv - 1
            Pun = I / NDiv
            ' Intervals are numbered from 1 and each is 1/NPI wide. For NPI = 4 and Pun = 0.6:
            ' INTERV = Int(2.4)+1 = 3, LI = 0.5, t = 0.1. The clamp keeps Pun near 1 on the last
            ' interval.
            INTERV = Int(Pun * NPI) + 1
            ' assign to the interval number "NPI" the last spline:
            If INTERV > NPI Then
                INTERV = NPI
            End If
            LI = (INTERV - 1) / NPI
            t = Pun - LI
            Pc(I).X = cof(4, INTERV).X * t ^ 3 + cof(3, INTERV).X * t ^ 2 + cof(2, INTERV).X * t + cof(1, INTERV).X
            Pc(I).Y = cof(4, INTERV).Y * t ^ 3 + cof(3, INTERV).Y * t ^ 2 + cof(2, INTERV).Y * t + cof(1, INTERV).Y
        Next I
        Pc(NDiv).X = Pi(NPI).X
        Pc(NDiv).Y = Pi(NPI).Y
    End Sub

    Private Sub T_Spline(ByRef Pi() As CadPoint, ByVal VZ As Integer, ByRef Pc() As CadPoint)
        ' Esegue l'interpolazione di una curva T_Spline definita da NPI+1 punti Pi
        '
        ' NPI+1 > Input CadPoints
        ' NDiv  > Output Points
        ' VZ    > Tension factor
        '
        ' Il risultato Š costituito da NDiv coppie di coordinate (Pc)
        '
        ' I coefficienti di interpolazione sono ovviamente valutati
        ' chiamando la funzione Find_TCof(Pi,NPI+1,CoT,Z) ove Z Š il
        ' fattore di tensione
        ' variables:

        Dim CoT() As CadPoint
        Dim NPI As Integer
        Dim NDiv As Integer
        Dim I As Integer
        Dim INTERV As Integer
        Dim LI As Double
        Dim LS As Double
        Dim T2 As Double
        Dim P1 As Double
        Dim Z As Double
        Dim T As Double
        Dim u As Double
        Dim t1 As Double
        Dim q As Double
        ' Z = Tension Factor (Tensione)
        Z = VZ
        NPI = UBound(Pi)
        NDiv = UBound(Pc)
        Find_TCof(Pi, NPI + 1, CoT, Z)
        Pc(0).X = Pi(0).X
        Pc(0).Y = Pi(0).Y
        P1 = 1 / NPI
        T2 = Sinh(Z * P1)
        ' Z must be nonzero: q = 1/Z^2, and Find_TCof divides by Sinh of Z*P1. P1 matches the
        ' interval width 1/(NPI-1) used in Find_TCof, since it receives NPI+1.
        q = 1 / Z / Z
        For I = 1 To NDiv - 1
            T = I / NDiv
            INTERV = Int(T * NPI) + 1
            ' assign to the interval number "NP" the last spline:
            If INTERV > NPI Then
                INTERV = NPI
            End If
            LI = (INTERV - 1) / NPI
            LS = INTERV / NPI
            t1 = LS - T
            u = T - LI
            ' At u = 0 (t1 = P1) the two terms reduce to Pi(INTERV-1), and at t1 = 0 to
            ' Pi(INTERV), so each piece passes through its end points.
            Pc(I).X = CoT(INTERV).X * q * Sinh(Z * t1) / T2 + (Pi(INTERV - 1).X - CoT(INTERV).X * q) * t1 / P1
            Pc(I).X = Pc(I).X + CoT(INTERV + 1).X * q * Sinh(Z * u) / T2 + (Pi(INTERV).X - CoT(INTERV + 1).X * q) * u / P1
            Pc(I).Y = CoT(INTERV).Y * q * Sinh(Z * t1) / T2 + (Pi(INTERV - 1).Y - CoT(INTERV).Y * q) * t1 / P1
            Pc(I).Y = Pc(I).Y + (CoT(INTERV + 1).Y * q * Sinh(Z * u) / T2 + (Pi(INTERV).Y - CoT(INTERV + 1).Y * q) * u / P1)
        Next I

        Pc(NDiv).X = Pi(NPI).X
        Pc(NDiv).Y = Pi(NPI).Y
    End Sub

    Private Sub Find_TCof(ByRef Pi() As CadPoint, ByVal NPI As Integer, ByRef s() As CadPoint, ByVal z As Double)
        ' Valuta i coefficienti di interpolazione "s(i)", relativi ai punti
        ' "Pi(x,y)", per la curva T_Spline.
        ' NPI > Number of Input CadPoints
        '
        ' Viene risolto un sistema ad incognite s(i) costituito da NPI-2
        ' equazioni
        ' H1*s(I-1)+H2*s(I)+H3*s(I+1)=Cns*(Pi(I+1)-2*Pi(I)+Pi(I-1))
        ' H1=1/P1-Z/SH , H2=2*Z*CH/SH-2/P1 , H3=1/P1-Z/SH , Cns=Z*Z/P1
        ' ove P1=1/(NPI-1) , SH=Sinh(Z*P1) , CH=Cosh(Z*P1)
        ' Il sistema Š risolto col metodo di Thomas-Gauss in NPI-2 iterazioni.
        ' I coefficienti valutati sono S(1)....S(NPI)
        ' Z = fattore di tensione

        ' variables:
        Dim Pp() As CadPoint
        Dim A() As Double
        Dim B() As Double
        Dim C() As Double
        Dim P1 As Double
        Dim CH As Double
        Dim H1 As Double
        Dim h2 As Double
        Dim Cns As Double
        Dim I As Integer

        ' Dimensionamento
        ReDim s(NPI)

        ReDim Pp(NPI)
        ReDim A(NPI)
        ReDim B(NPI)
        ReDim C(NPI)
        ' CH holds Z*P1, the argument passed to Sinh and Cosh; H1 and h2 are the off-diagonal and
        ' diagonal terms of the system described above.
        P1 = 1 / (NPI - 1)
        CH = Z * P1
        H1 = 1 / P1 - Z / Sinh(CH)
        h2 = Z * 2 * Cosh(CH) / Sinh(CH) - 2 / P1
        For I = 1 To NPI - 2
            A(I) = H1
            B(I) = h2
            C(I) = H1
        Next I
        Cns = Z * Z / P1
        For I = 1 To NPI - 2
            Pp(I).X = (Pi(I + 1).X - 2 * Pi(I).X + Pi(I - 1).X) * Cns
            Pp(I).Y = (Pi(I + 1).Y - 2 * Pi(I).Y + Pi(I - 1).Y) * Cns
        Next I
        TRIDAG(A, B, C, Pp, s, NPI - 2)
        ' Same top-down shift as in Find_CCof, so s(k) belongs to point Pi(k-1).
        For I = 1 To NPI - 2
            s(NPI - I).X = s(NPI - 1 - I).X
            s(NPI - I).Y = s(NPI - 1 - I).Y
        Next I

        ' Zero end values fix the ends as in the natural cubic case.
        s(1).X = 0 : s(NPI).X = 0
        s(1).Y = 0 : s(NPI).Y = 0
    End Sub

    Private Sub Find_CCof(ByRef Pi() As CadPoint, ByVal NPI As Integer, ByRef cof(,) As CadPoint)

        ' Valuta i coefficienti della curva C_Spline "cof(4,i),cof(3,i),cof(2,i)
        ' "cof(1,i)" relativi ai punti "Pi(x,y)".
        ' Vengono forniti tutti i coefficienti per le singole coordinate "x" e "y"
        '
        ' La X(t) e la y(t) vengono risolte ciascuna con un sistema ad incognite "c(i)"
        ' ed NPI-2 equazioni.
        ' Dette H=1/(n-1) per comoditÖ ed indicando con "Pi(x,y)"
        ' le componenti del vettore di posizione del punto "i", il sistema
        ' assume la struttura:
        ' c(i-1) + 4*c(i) + c(i+1) = Cns*(Pi(i+1)-2*Pi(i)+Pi(i-1))
        ' ove Cns = 6/H^2
        ' Il sistema Š risolto con il metodo di Thomas-Gauss che prevede la riduzione
        ' della matrice in forma triangolare mediante (n-2) iterazioni.
        ' Il vettore soluzione "s(i)" viene utilizzato per valutare la curva.
        '
        ' I coefficienti sono determinati per ciascuno degli intervalli "i"
        ' usando le funzioni polinomiali:
        '
        ' cof(4,i)*(t-li)^3+cof(3,i)*(t-li)^2+cof(2,i)*(t-li)+cof(1,i)
        '
        ' ove i Š il numero di interval (i = 1 .... 2) e t la variabile indipendente
        ' t Š ristretta all'intervallo "i".
        ' Per calcolare il puntio desiderato prendiamo t>=0 e t<=1.

        Dim p_array() As CadPoint
        Dim h As Double
        Dim NPI_2 As Integer
        Dim ss() As CadPoint
        Dim C1 As Double()
        Dim C2 As Double()
        Dim C3 As Double()
        Dim I As Integer

        ReDim p_array(NPI)
        ReDim cof(4, NPI)
        ReDim ss(NPI)
        ReDim C1(NPI)
        ReDim C2(NPI)
        ReDim C3(NPI)

        ' NPI here is the point count, so C_Spline's call with NPI+1 gives h = 1/NPI, matching its
        ' interval width.
        h = 1 / (NPI - 1)
        NPI_2 = NPI - 2
        For I = 1 To NPI_2
            C1(I) = 1
            C2(I) = 4
            C3(I) = 1
        Next
        For I = 1 To NPI - 2
            p_array(I).X = 6 * (Pi(I + 1).X - 2 * Pi(I).X + Pi(I - 1).X) / h / h
            p_array(I).Y = 6 * (Pi(I + 1).Y - 2 * Pi(I).Y + Pi(I - 1).Y) / h / h
        Next I
        TRIDAG(C1, C2, C3, p_array, ss, NPI - 2)
        ' Copy from the top down so each value is read before it is overwritten. This shifts the
        ' interior solution up one slot so ss(k) belongs to point Pi(k-1), ready for the zero end
        ' values set next.
        For I = 1 To NPI - 2
            ss(NPI - I).X = ss(NPI - 1 - I).X
            ss(NPI - I).Y = ss(NPI - 1 - I).Y
        Next I

        'SS[OUT] , cof(,) contiene le costanti che descrivono le splines in ciascuno
        'dei sottointervalli.


        ss(1).X = 0 : ss(NPI).X = 0
        ' Zero second derivatives at both ends make this a natural cubic spline; the first and
        ' last segments have no curvature at their outer points.
        ss(1).Y = 0 : ss(NPI).Y = 0

        For I = 1 To NPI - 1
            cof(4, I).X = (ss(I + 1).X - ss(I).X) / 6 / h
            cof(4, I).Y = (ss(I + 1).Y - ss(I).Y) / 6 / h
            cof(3, I).X = ss(I).X / 2
            cof(3, I).Y = ss(I).Y / 2
            cof(2, I).X = ((Pi(I).X - Pi(I - 1).X) / h) - (((2 * ss(I).X) + ss(I + 1).X) * h / 6)
            cof(2, I).Y = ((Pi(I).Y - Pi(I - 1).Y) / h) - (((2 * ss(I).Y) + ss(I + 1).Y) * h / 6)
            cof(1, I).X = Pi(I - 1).X
            cof(1, I).Y = Pi(I - 1).Y
        Next I

    End Sub

    ''' <summary>
    ''' Thomas algorithm over indices 1 to NPI_2; a(1) and c(NPI_2) are never read. A zero pivot
    ''' jumps to the end and leaves s only partly solved.
    ''' </summary>
    Private Sub TRIDAG(ByRef a() As Double, ByRef B() As Double, ByRef c() As Double, ByRef f() As CadPoint, ByRef s() As CadPoint, ByVal NPI_2 As Integer)

        ' Risolve con il metodo di Thomas-Gauss un sistema di NPI-2 equazioni
        ' La dimensione della matrice A Š (NPI-2)*(NPI-2)
        ' e corrisponde ad 1 matrice tridiagonale
        ' Il vettore noto f ha come componenti f(2),f(3),....,f(NPI-1)
        ' e corrisponde ad 1 vettore NPI-2 dimensionale
        ' Il vettore soluzione ovvero le incognite s(i) hanno identico intervallo degli indici
        ' delle componenti f(i)

        ' variables:
        Dim e() As Object
        Dim I As Integer
        Dim bet As Double

        ReDim e(NPI_2)

        If B(1) = 0 Then GoTo lc102
        bet = B(1)
        s(1).X = f(1).X / bet
        s(1).Y = f(1).Y / bet

        For I = 2 To NPI_2
            e(I) = c(I - 1) / bet
            bet = B(I) - (a(I) * e(I))
            If bet = 0 Then GoTo lc102
            s(I).X = (f(I).X - a(I) * s(I - 1).X) / bet
            s(I).Y = (f(I).Y - a(I) * s(I - 1).Y) / bet
        Next I
        ' Back substitution; e(I) holds the factor eliminated in the forward pass.
        For I = NPI_2 - 1 To 1 Step -1
            s(I).X = s(I).X - (e(I + 1) * s(I + 1).X)
            s(I).Y = s(I).Y - (e(I + 1) * s(I + 1).Y)
        Next I
lc102:
    End Sub

    Private Function Cosh(ByVal z As Double) As Double
        ' Valuta il coseno iperbolico di "z"
        ' Cosh = (Exp(z) + Exp(-z))/2
        Cosh = (Exp(z) + Exp(-z)) / 2
    End Function

    Private Function Sinh(ByVal z As Double) As Double
        ' Valuta il seno iperbolico di "z"
        ' Sinh = (Exp(z) - Exp(-z))/2
        Sinh = (Exp(z) - Exp(-z)) / 2
    End Function
#End Region
#Region "Intersection Sub-Routines"

    Private Function CreateLine(ByVal x1 As Single, ByVal y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As CadLine
        Dim myLine As CadLine
        Dim p1, p2 As CadPoint

        p1.X = x1 : p1.Y = y1
        p2.X = X2 : p2.Y = Y2
        myLine.P1 = p1 : myLine.P2 = p2

        CreateLine = myLine
    End Function

    Private Function CreateEllipse(ByVal xc As Single, ByVal yc As Single, ByVal aR As Single, ByVal bR As Single, ByVal Angle As Single) As CadEllipse
        Dim myEllipse As CadEllipse
        Dim p1, p2, p3, p4 As CadPoint
        Dim t As Single

        myEllipse.Angle1 = 0
        myEllipse.Angle2 = 360
        myEllipse.NumPoints = 32

        ' Foci sit at the centre plus or minus sqrt(aR^2 - bR^2) along the major axis, e.g. aR =
        ' 5, bR = 3 gives t = 4. When aR <= bR both foci fall on the centre. P1 is the end of the
        ' minor axis, above the centre before rotation.
        If aR ^ 2 - bR ^ 2 > 0 Then
            t = Sqrt(aR ^ 2 - bR ^ 2)
        Else
            t = 0
        End If

        p1.X = xc - t : p1.Y = yc
        p2.X = xc + t : p2.Y = yc
        p3.X = xc : p3.Y = yc + bR

        ' With t = 0 the rotation is skipped, so a circle's P1 stays directly above the centre.
        If Angle <> 0 And t <> 0 Then
            p4.X = xc : p4.Y = yc
            p1 = RotatePoint(p1, p4, Angle)
            p2 = RotatePoint(p2, p4, Angle)
            p3 = RotatePoint(p3, p4, Angle)
        End If

        myEllipse.F1 = p1
        myEllipse.F2 = p2
        myEllipse.P1 = p3

        CreateEllipse = myEllipse


    End Function

    Function LineToEllipseIntersection(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal xc As Single, ByVal yc As Single, ByVal aR As Single, ByVal bR As Single, ByVal Angle As Single, ByRef fPointOnLine As Boolean, ByRef xRes() As Single, ByRef yRes() As Single) As Short

        ' Restituisce gli eventuali punti di intersezione fra
        ' un Ellisse già dichiarata e Linea individuata dalle coordinate
        ' estremali X1,Y1,X2,Y2 con l'opzione di restituire soltanto
        ' i punti che giaccino sulla Linea stessa

        Dim Li As CadLine
        Dim El As CadEllipse
        Dim p1() As CadPoint
        Dim n1 As Short
        Dim N As Short
        Dim Tmp As Single
        Dim xp, yp As Single
        Dim C As Short ' Intersection Counter

        ReDim xRes(0)
        ReDim yRes(0)

        ' Crea primitiva ellisse
        El = CreateEllipse(xc, yc, aR, bR, Angle)
        Li = CreateLine(x1, y1, x2, y2)

        n1 = LineEllipseIntersect(Li, El, p1)

        ReDim xRes(n1 + 1)
        ReDim yRes(n1 + 1)

        ' p1 is read from index 0 to n1, so n1 is taken as the last index of p1, not a count.
        ' Results are stored from index 1; index 0 of xRes and yRes stays unused.
        For N = 1 To n1 + 1
            Tmp = 0 : xp = p1(N - 1).X : yp = p1(N - 1).Y
            oMath.CheckPointOnLine(x1, y1, x2, y2, xp, yp, Tmp)

            ' When fPointOnLine is set, only a Tmp of 1 from CheckPointOnLine keeps a point;
            ' otherwise every point is kept.
            If Tmp = 1 Or Not fPointOnLine Then
                C = C + 1 : xRes(C) = xp : yRes(C) = yp
            End If
        Next

        ' Trims to the kept points; with none kept only index 0 remains and 0 is returned.
        ReDim Preserve xRes(C)
        ReDim Preserve yRes(C)

        LineToEllipseIntersection = C

    End Function

    Function EllipseToEllipseIntersection(ByVal xc1 As Single, ByVal yc1 As Single, ByVal aR1 As Single, ByVal bR1 As Single, ByVal Angle1 As Single, ByVal xc2 As Single, ByVal yc2 As Single, ByVal aR2 As Single, ByVal bR2 As Single, ByVal Angle2 As Single, ByRef xRes() As Single, ByRef yRes() As Single) As Short

        ' Restituisce gli eventuali punti di intersezione fra 2 ellissi già' dichiarate
        ' In cui i dati ellisse sono:
        ' Xc,Yc: centro, aR: Semiasse Maggiore, bR: Semiasse minore, Angle: Angolo Inclinazione rispetto all'asse delle X

        Dim El1, El2 As CadEllipse
        Dim p() As CadPoint
        Dim N As Short

        ' Crea primitive ellissi Ellisse1, Ellisse2
        El1 = CreateEllipse(xc1, yc1, aR1, bR1, Angle1)
        El2 = CreateEllipse(xc2, yc2, aR2, bR2, Angle2)

        ' Ricerca punti di intersezione
        Dim nP As Short = EllipseEllipseIntersect(El1, El2, p)


        ' Restituisce risultati in XRes,YRes

        EllipseToEllipseIntersection = nP + 1
        ' nP is taken as the last index of p, so nP + 1 points are copied into slots 1 to nP + 1
        ' and slot 0 is unused.
        ReDim xRes(nP + 1)
        ReDim yRes(nP + 1)

        For N = 1 To nP + 1
            xRes(N) = p(N - 1).X
            yRes(N) = p(N - 1).Y
        Next

    End Function
#End Region
End Class
