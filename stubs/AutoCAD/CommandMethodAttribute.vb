' Stands in for AutoCAD's managed API: the attribute that names a plug-in's command.
Namespace Global.Autodesk.AutoCAD.Runtime

    Public Class CommandMethodAttribute
        Inherits Attribute

        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub

        Public ReadOnly Property GlobalName As String

    End Class
End Namespace
