' Stand-in for the server's params type library (Mellaria.SAF.SAFParamsTypeLib), which cannot be
' had here: a tree of named nodes, each with a value and ordered children.
Namespace Mellaria.SAF.SAFParamsTypeLib

    Public Interface ISAFParams
        Property Name As String
        Property Value As Object
        ReadOnly Property Children As List(Of ISAFParams)
        Function Exists(ByVal name As String) As Boolean
        ''' <summary>The child of that name, or Nothing.</summary>
        Function Item(ByVal name As String) As ISAFParams
        Function Add(ByVal name As String) As ISAFParams
    End Interface

    Public Class SAFParams
        Implements ISAFParams

        Private ReadOnly mChildren As New List(Of ISAFParams)

        Public Property Name As String = "" Implements ISAFParams.Name
        Public Property Value As Object Implements ISAFParams.Value

        Public ReadOnly Property Children As List(Of ISAFParams) Implements ISAFParams.Children
            Get
                Return mChildren
            End Get
        End Property

        Public Function Exists(ByVal name As String) As Boolean Implements ISAFParams.Exists
            Return Item(name) IsNot Nothing
        End Function

        Public Function Item(ByVal name As String) As ISAFParams Implements ISAFParams.Item
            Return mChildren.Find(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Add(ByVal name As String) As ISAFParams Implements ISAFParams.Add
            Dim child As New SAFParams With {.Name = name}
            mChildren.Add(child)
            Return child
        End Function
    End Class

End Namespace
