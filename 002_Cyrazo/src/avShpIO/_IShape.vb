' Declares a shape contract visible only inside its assembly. It has four Double position
' properties, a null state read through IsNull and set through write-only MakeNull, and Distance.
Namespace avShpIO
Friend Interface _IShape
    ReadOnly Property IsNull() As Boolean
    ReadOnly Property Left() As Double
    ReadOnly Property Top() As Double
    ReadOnly Property Right() As Double
    ReadOnly Property Bottom() As Double
    WriteOnly Property MakeNull() As Boolean
    Function Distance(ByRef aShape As Object) As Double
End Interface
End Namespace
