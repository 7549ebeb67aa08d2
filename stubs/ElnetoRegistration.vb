' Stand-in for the host's licence check, ElnetoRegistration. It always refuses: no trial, no days
' left, and no key verifies, whatever the product.
Namespace ElnetoRegistration

    Public Class CActivation

        Public Sub New(ByVal licenseKey As String, ByVal id As Integer)
        End Sub

        Public ReadOnly Property IsInTrialMode() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property DaysLeftInTrial() As Integer
            Get
                Return 0
            End Get
        End Property

        Public Function VerifyKey() As Boolean
            Return False
        End Function

    End Class

End Namespace
