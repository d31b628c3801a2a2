''' <summary>
''' Common base of the classes that hold resources: Dispose runs the derived class's Release.
''' </summary>
Public MustInherit Class DisposableBase
    Implements IDisposable

#Region "Methods"
    Public Sub Dispose() Implements IDisposable.Dispose
        Release(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected MustOverride Sub Release(ByVal disposing As Boolean)
#End Region
End Class
