Imports System.Reflection
Imports System.Windows.Forms
Imports TestSupport

''' <summary>
''' Lives in the AppDomain whose base folder holds the program's files (so the form reads and
''' writes its .exe.config there), shows the window and works its controls and handlers as a user
''' would. Each call takes the answers to the windows it opens: "OK", "Yes", "No", "Cancel" for a
''' message box, a path for the file dialog; it returns the messages shown.
''' </summary>
Public Class FormDriver
    Inherits MarshalByRefObject

    Private form As Form

    Public Sub Start()
        form = New ServiceConfigurator.frmServiceConfigurator()
        Answering(Sub() form.Show(), {})
    End Sub

    ''' <summary>Calls the handler as a click would.</summary>
    Public Function Click(ByVal handler As String, ByVal ParamArray answers() As String) As String()
        Dim m As MethodInfo = form.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic)
        Return Answering(Sub() m.Invoke(form, New Object() {form, EventArgs.Empty}), answers)
    End Function

    Public Sub SetValue(ByVal name As String, ByVal prop As String, ByVal value As Object)
        Dim c As Object = Control(name)
        Answering(Sub() c.GetType().GetProperty(prop).SetValue(c, value, Nothing), {})
    End Sub

    Public Function GetValue(ByVal name As String, ByVal prop As String) As Object
        Dim c As Object = Control(name)
        Return c.GetType().GetProperty(prop).GetValue(c, Nothing)
    End Function

    Public Function Items(ByVal name As String) As String()
        Dim c As ComboBox = CType(Control(name), ComboBox)
        Return (From o As Object In c.Items Select c.GetItemText(o)).ToArray()
    End Function

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return form.IsDisposed
        End Get
    End Property

    Public Function RegistryFlag() As String
        Return CStr(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured").GetValue("Configure"))
    End Function

    ''' <summary>Removes the configured flag that an earlier run left in the registry.</summary>
    Public Sub ClearRegistryFlag()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\\FENROTOR World\\FENROTOR FlexReport\\Configured", False)
    End Sub

    ''' <summary>Closes the window, answering its exit question with Yes.</summary>
    Public Sub Close()
        If Not form.IsDisposed Then Answering(Sub() form.Close(), {"Yes"})
    End Sub

    Private Function Control(ByVal name As String) As Object
        Return form.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form, Nothing)
    End Function

    Private Shared Function Answering(ByVal action As Action, ByVal answers() As String) As String()
        Dim result As DialogResult
        Using modal As New ModalAnswers((From a In answers Select If([Enum].TryParse(a, result), ModalAnswers.Press(result), ModalAnswers.ChooseFiles(a))).ToArray())
            action()
            Application.DoEvents()
            Return modal.Seen.ToArray()
        End Using
    End Function
End Class
