' Stands in for AutoCAD's command line: loads the plug-in DLLs named as arguments (NETLOAD) and
' runs the typed commands on the UI thread, one instance of each command class reused throughout.
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime

Module Program
    Private ReadOnly _commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _instances As New Dictionary(Of Type, Object)
    Private ReadOnly _ui As New Control()

    Sub Main(ByVal args As String())
        For Each path As String In args
            For Each t As Type In Assembly.LoadFrom(path).GetTypes()
                For Each m As MethodInfo In t.GetMethods()
                    For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        _commands(a.GlobalName) = m
                    Next
                Next
            Next
        Next
        _ui.CreateControl()
        Dim reader As New Thread(AddressOf ReadCommands)
        reader.IsBackground = True
        reader.Start()
        Application.Run()
    End Sub

    Private Sub ReadCommands()
        Do
            Console.Write("Command: ")
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            line = line.Trim()
            If line.Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit Do
            If line <> "" Then _ui.Invoke(New Action(Of String)(AddressOf RunCommand), line)
        Loop
        _ui.Invoke(New MethodInvoker(AddressOf Application.ExitThread))
    End Sub

    Private Sub RunCommand(ByVal name As String)
        Dim method As MethodInfo = Nothing
        If Not _commands.TryGetValue(name, method) Then
            Console.WriteLine("Unknown command ""{0}"".", name)
            Return
        End If
        Dim target As Object = Nothing
        If Not _instances.TryGetValue(method.DeclaringType, target) Then
            ' Unlike this stub, AutoCAD creates a command class instance per open document and
            ' none at all for Shared command methods.
            target = Activator.CreateInstance(method.DeclaringType)
            _instances(method.DeclaringType) = target
        End If
        method.Invoke(target, Nothing)
    End Sub
End Module
