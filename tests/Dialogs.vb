Imports System.Reflection
Imports Melvorix.GEODSS.ANNGeoInputs.Example

''' <summary>
''' Answers the modal dialogs (message boxes, forms shown with ShowDialog) that code under test
''' opens, the way a user would: a timer on the test's thread finds each one and clicks a button.
''' </summary>
Public Module Dialogs
    ''' <summary>
    ''' Runs action; each dialog it opens is answered by handler, or else by clicking the button
    ''' named answer (its text without the access-key ampersand) or closing it. Returns the text of
    ''' every message box seen.
    ''' </summary>
    Public Function Answering(ByVal action As Action, Optional ByVal answer As String = "OK", Optional ByVal handler As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim busy As Boolean = False
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                If busy Then Return
                busy = True
                Try
                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        If Not f.Modal OrElse Not f.Visible Then Continue For
                        If handler IsNot Nothing AndAlso handler(f) Then Continue For
                        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        seen.Add(If(field Is Nothing, f.Text, CStr(field.GetValue(f))))
                        Dim button As Button = Program.AllControls(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
                        If button IsNot Nothing Then button.PerformClick() Else f.Close()
                    Next
                Finally
                    busy = False
                End Try
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>Picks a folder in a folder dialog, through its tree, and clicks OK.</summary>
    Public Function ChooseFolder(ByVal dialog As Form, ByVal folder As String) As Boolean
        Dim tree As TreeView = Program.AllControls(dialog).OfType(Of TreeView)().FirstOrDefault()
        If tree Is Nothing Then Return False
        Dim node As TreeNode = tree.Nodes(0)
        For Each name As String In {"My Computer", "HDD"}.Concat(folder.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries))
            node.Expand()
            node = node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name OrElse n.Text.StartsWith(name & " ("))
        Next
        tree.SelectedNode = node
        Program.AllControls(dialog).OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
        Return True
    End Function

    ''' <summary>Types a file's path into a file dialog and clicks Open.</summary>
    Public Function ChooseFile(ByVal dialog As Form, ByVal file As String) As Boolean
        Dim open As Button = Program.AllControls(dialog).OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Open")
        If open Is Nothing Then Return False
        Program.AllControls(dialog).OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = file
        open.PerformClick()
        Return True
    End Function
End Module
