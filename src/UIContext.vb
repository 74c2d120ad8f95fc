Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' Public route for building one labelled input, because EntityUtility is Friend. It holds no
''' resources, so Dispose only records that it ran.
''' </summary>
Public Class UIContext
    Implements IDisposable

    Public Sub New()

    End Sub

    Private Function Load(Of T As {Class, New})() As T
        Dim o As New T
        Return o
    End Function
    Public Function RenderInput(ByVal Label As String, _
                                       ByVal Mode As InputMode, _
                                       Optional ByVal DefaultValue As Object = Nothing, _
                                       Optional ByVal OuterDivCSS As String = "EUI_InputRow", _
                                       Optional ByVal LabelDivCSS As String = "EUI_Label", _
                                       Optional ByVal ControlDivCSS As String = "EUI_Control") As Control

        Return EntityUtility.RenderInput(Label, Mode, DefaultValue, OuterDivCSS, LabelDivCSS, ControlDivCSS)

    End Function

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' Set unconditionally, so later Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
