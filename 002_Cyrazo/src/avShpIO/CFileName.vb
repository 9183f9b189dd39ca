' Holds one full file path as a drive letter, a colon and a backslash-separated string, and lets
' callers read or replace its base name and extension. SetFileSpec checks and stores the path, and
' should run before the other members, because each of them scans the stored string for its last
' backslash and last dot. The base-name and extension setters splice new text around those
' positions. GetFileSpec turns the stored form back into a slash path when the platform's
' directory separator is a slash. Each setter re-raises any error and leaves the stored path as it
' was.
Imports LibMath
Namespace avShpIO
    Friend Class CFileName

        ''' <summary>
        ''' Error numbers passed to Err.Raise when a path or a piece of one is rejected.
        ''' </summary>
        Public Enum C_FileName_ERRORS
            FileSpecNotInitilized = &H80040202
            invalidFileSpec = &H80040203
        End Enum

        ''' <summary>
        ''' The stored path in backslash form with a drive prefix, or vbNullString until SetFileSpec
        ''' succeeds.
        ''' </summary>
        Private FN As String
        ''' <summary>
        ''' The value is assigned to FN only after every check passes, so a rejected value leaves
        ''' the previous path in place.
        ''' </summary>
        Public WriteOnly Property SetFileSpec() As String
            Set(ByVal Value As String)
                On Error GoTo oops
                Dim Length As Integer, LastColon As Integer, LastSlash As Integer
                ' A rooted path of a system without drive letters is held as one on drive C:.
                If Mid(Value, 1, 1) = "/" Then Value = "C:" & Replace(Value, "/", "\")
                ' The length is taken after the slash-to-backslash mapping, so "/data/roads.shp"
                ' becomes "C:\data\roads.shp" with length 17.
                Length = Len(Value)
                If Length = 0 Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")

                Dim cur As String, i As Integer
                cur = Mid(Value, 1, 1)
                ' The first character must be an ASCII letter: codes above "Z" must fall in
                ' "a".."z", and all other codes must fall in "A".."Z".
                If Asc(cur) > &H5A Then
                    If Asc(cur) < &H61 Or Asc(cur) > &H7A Then
                        Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                    End If
                Else
                    If Asc(cur) < &H41 Or Asc(cur) > &H5A Then
                        Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                    End If
                End If
                If Mid(Value, 2, 1) <> ":" Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                ' Pairs of adjacent characters are checked, so "\\" and ".." are rejected anywhere
                ' in the path.
                For i = 1 To Length - 1
                    If Mid(Value, i, 1) = "\" And Mid(Value, i + 1, 1) = "\" Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                    If Mid(Value, i, 1) = "." And Mid(Value, i + 1, 1) = "." Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                Next
                ' LastColon records the position of the last dot, not a colon. For
                ' "C:\data\roads.shp" LastSlash is 8 and LastColon is 14.
                LastSlash = -1 : LastColon = -1
                For i = 1 To Length
                    If Mid(Value, i, 1) = "\" Then LastSlash = i
                    If Mid(Value, i, 1) = "." Then LastColon = i
                Next
                ' A path needs at least one backslash and a dot after the last one, so
                ' "C:\data\roads" and "C:\data.d\roads" are both rejected.
                If LastSlash = -1 Or LastColon = -1 Or LastColon < LastSlash Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                ' The scan starts at position 3 so that the drive colon is allowed while any later
                ' colon is rejected. A "/" here can only come from a path that did not start with
                ' "/".
                For i = 3 To Length
                    cur = Mid(Value, i, 1)
                    If cur = "?" Or (Asc(cur) = 34) Or cur = "*" Or cur = "|" Or _
                    cur = "/" Or cur = ">" Or cur = "<" Or cur = ":" Then _
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                Next i
                For i = LastSlash + 1 To Length
                    cur = Mid(Value, i, 1)
                    If cur = "\" Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetFileSpec", "The FileSpec is invalid")
                Next
                FN = Value
                Exit Property
' Re-raises the caught error with its own number, source and text, so callers see the original
' failure.
oops:           Err.Raise(Err.Number, Err.Source, Err.Description)
            End Set
        End Property
        Public ReadOnly Property GetFileSpec() As String
            Get
                ' On a slash-separator platform the "C:" prefix is dropped and backslashes become
                ' slashes, so "/data/roads.shp" reads back unchanged. Otherwise the stored form is
                ' returned.
                GetFileSpec = If(IO.Path.DirectorySeparatorChar = "/"c, Replace(Mid(FN, 3), "\", "/"), FN)
            End Get
        End Property

        Public ReadOnly Property GetBaseName() As String
            Get
                Dim Length As Integer, i As Integer, LastSlash As Integer, LastDot As Integer
                Length = Len(FN)
                If Length = 0 Then GetBaseName = Nothing : Exit Property
                For i = 1 To Length
                    If Mid(FN, i, 1) = "\" Then LastSlash = i
                    If Mid(FN, i, 1) = "." Then LastDot = i
                Next
                ' Returns the text between the last backslash and the last dot, so
                ' "C:\data\roads.shp" gives Mid(FN, 9, 5) = "roads".
                GetBaseName = Mid(FN, LastSlash + 1, LastDot - LastSlash - 1)
            End Get
        End Property

        Public WriteOnly Property SetBaseName() As String
            Set(ByVal Value As String)
                Dim DotPosition As Integer, SlashPosition As Integer
                On Error GoTo oops
                ' The new name may not be empty or contain any path or wildcard character,
                ' including "\", so it cannot add a directory level.
                If Len(Value) = 0 Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
                Dim Length As Integer, i As Integer, Left As String, Right As String, Ch As String
                For i = 1 To Len(Value)
                    Ch = Mid(Value, i, 1)
                    If Ch = "?" Or (Asc(Ch) = 34) Or Ch = "*" Or Ch = "|" Or Ch = "/" Or Ch = ">" Or Ch = "<" Or Ch = ":" Or Ch = "\" Then _
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
                Next
                Length = Len(FN)
                For i = 1 To Length
                    If Mid(FN, i, 1) = "\" Then SlashPosition = i
                    If Mid(FN, i, 1) = "." Then DotPosition = i
                Next
                ' Keeps everything through the last backslash and everything from the last dot on.
                ' "rivers" turns "C:\data\roads.shp" into "C:\data\rivers.shp".
                Left = Mid(FN, 1, SlashPosition)
                Right = Mid(FN, DotPosition, Length - DotPosition + 1)
                FN = Left & Value & Right
                Exit Property
oops:           Err.Raise(Err.Number, Err.Source, Err.Description)
            End Set
        End Property

        Public ReadOnly Property GetExtension() As String
            Get
                Dim Length As Integer, i As Integer, LastDot As Integer
                Length = Len(FN)
                For i = 1 To Length
                    If Mid(FN, i, 1) = "." Then LastDot = i
                Next
                ' Returns what follows the last dot, so "C:\data\roads.shp" gives "shp".
                GetExtension = Mid(FN, LastDot + 1, Len(FN) - LastDot)
            End Get
        End Property

        Public WriteOnly Property SetExtension() As String
            Set(ByVal Value As String)
                Dim DotPosition As Integer
                On Error GoTo oops
                If Len(Value) = 0 Then Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetBaseName", "The FileSpec is invalid")
                Dim Length As Integer, i As Integer, Left As String, ch As String
                For i = 1 To Len(Value)
                    ch = Mid(Value, i, 1)
                    If ch = "?" Or (Asc(ch) = 34) Or ch = "*" Or ch = "|" Or ch = "/" Or ch = ">" Or ch = "<" Or ch = ":" Or ch = "\" Then _
                    Err.Raise(C_FileName_ERRORS.invalidFileSpec, "C_FileName::SetExtension", "The FileSpec is invalid")
                Next
                Length = Len(FN)
                For i = 1 To Length
                    If Mid(FN, i, 1) = "." Then DotPosition = i
                Next
                ' Keeps the path through the last dot and appends the new text, so "dbf" turns
                ' "C:\data\roads.shp" into "C:\data\roads.dbf".
                Left = Mid(FN, 1, DotPosition)
                FN = Left & Value
                Exit Property
oops:           Err.Raise(Err.Number, Err.Source, Err.Description)
            End Set
        End Property

        Public Sub New()
            FN = vbNullString
        End Sub
    End Class
End Namespace
