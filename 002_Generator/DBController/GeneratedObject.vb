Namespace GenLogic

    Public Class GeneratedObject

        Public ReadOnly Property SummaryPageHTML As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property CNCText As String
            Get
                Return ""
            End Get
        End Property

    End Class

End Namespace
