' Stand-in for the scripting engine (WinWrap.Basic.BasicNoUIObj), which cannot be had here. The
' engine is licensed through Secret; this stand-in knows no licence and refuses every Secret, so
' Initialize raises "not licensed". The members used after Initialize only exist so that the
' plug-ins compile, and raise the same error if reached.
Namespace WinWrap.Basic

    Public Class BasicNoUIObj

        Public Property Secret As Guid

        Public Sub Initialize()
            NotLicensed()
        End Sub

        Public Property EventMode As Boolean
            Get
                Return NotLicensed()
            End Get
            Set(ByVal value As Boolean)
                NotLicensed()
            End Set
        End Property

        Public Property Code As String
            Get
                Return NotLicensed()
            End Get
            Set(ByVal value As String)
                NotLicensed()
            End Set
        End Property

        Public Property Run As Boolean
            Get
                Return NotLicensed()
            End Get
            Set(ByVal value As Boolean)
                NotLicensed()
            End Set
        End Property

        Public Sub AddExtension(ByVal text As String, ByVal extension As Object)
            NotLicensed()
        End Sub

        Public Function SyntaxCheck() As Boolean
            Return NotLicensed()
        End Function

        Public Function Evaluate(ByVal expression As String) As Object
            Return NotLicensed()
        End Function

        Public Sub Shutdown()
            NotLicensed()
        End Sub

        Public Sub Disconnect()
            NotLicensed()
        End Sub

        Private Shared Function NotLicensed() As Object
            Throw New InvalidOperationException("The scripting engine is not licensed.")
        End Function

    End Class

End Namespace
