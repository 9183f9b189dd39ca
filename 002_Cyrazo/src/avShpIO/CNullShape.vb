' Declares CNullShape in avShpIO as a class with no members.
Imports System.Math
Imports avDBF.modDBFMain
Namespace avShpIO
Friend Class CNullShape

End Class
End Namespace
