' Stand-in for the Foxtable host: opens a project file (tables, forms, event bindings), loads the
' project's parts and calls their handlers by name when a form, control or table raises an event.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

Namespace Foxtable

    Public Module Host
        Friend Filling As Boolean
        Friend Exiting As Boolean
        Friend Folder As String
        Friend FormList As New FormCollection
        Friend TableList As New TableCollection
        Friend DataTableList As New DataTableCollection
        Private ReadOnly Parts As New List(Of Assembly)
        Private Running As Boolean
        ' True once the program has ended: Project.Exit, or no form of the project left open.
        Public Ended As Boolean

        Public Sub Main(args() As String)
            Start(args(0), If(args.Length > 1, args(1), Nothing))
            Running = True
            Application.Run()
        End Sub

        ' Opens the project file on the data folder (default: "data" beside the project file)
        ' and shows its start form.
        Public Sub Start(projectFile As String, Optional dataFolder As String = Nothing)
            CloseAll()
            Ended = False
            Dim doc = XDocument.Load(projectFile)
            Folder = Path.GetDirectoryName(Path.GetFullPath(projectFile))
            dataFolder = If(dataFolder, Path.Combine(Folder, "data"))
            Directory.CreateDirectory(dataFolder)
            Parts.Clear()
            For Each p In doc.Root.Elements("Part")
                Parts.Add(Assembly.LoadFrom(Path.Combine(Folder, LocalPath(p.@path))))
            Next
            DataTableList = New DataTableCollection
            For Each t In doc.Root.Elements("Table")
                Dim schema As New System.Data.DataTable(t.@name)
                For Each c In t.Elements("Column")
                    schema.Columns.Add(c.@name, System.Type.GetType("System." & c.@type), If(c.@expression, ""))
                Next
                For Each r In t.Elements("Row")
                    Dim row = schema.NewRow()
                    For Each a In r.Attributes()
                        row(a.Name.LocalName) = a.Value
                    Next
                    schema.Rows.Add(row)
                Next
                Dim table As New DataTable(t.@name, schema, If(t.Elements("Column").Any(), Path.Combine(dataFolder, t.@name & ".xml"), Nothing))
                DataTableList.Items(t.@name) = table
                table.Grid.CurrentChangedHandler = t.@CurrentChanged
            Next
            FormList = New FormCollection
            For Each f In doc.Root.Elements("Form")
                FormList.Items(f.@name) = New WinForm.Form(f)
            Next
            For Each t In DataTableList.Items.Values
                t.Load()
            Next
            FormList(doc.Root.@start).Open()
        End Sub

        ' Calls the handler "Name", or "part:Name" where a name is in more than one part.
        Friend Sub Raise(handler As String, args As Object)
            If handler Is Nothing Then Return
            Dim part = If(handler.Contains(":"), handler.Split(":"c)(0), Nothing)
            Dim name = handler.Split(":"c).Last()
            Dim method = Parts.Where(Function(a) part Is Nothing OrElse a.GetName().Name = part).Select(Function(a) a.GetType("UserCode")?.GetMethod(name)).Single(Function(m) m IsNot Nothing)
            Try
                method.Invoke(Nothing, {args})
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
        End Sub

        ' The program ends when no form of the project is open any more.
        Friend Sub CheckEnd()
            Dim t As New Timer With {.Interval = 1}
            AddHandler t.Tick,
                Sub()
                    t.Dispose()
                    If Not FormList.Items.Values.Any(Function(f) f.Opened) Then Finish()
                End Sub
            t.Start()
        End Sub

        ' Closes every form of the project without raising BeforeClose.
        Friend Sub CloseAll()
            Exiting = True
            For Each f In FormList.Items.Values
                f.BaseForm.Close()
            Next
            Exiting = False
        End Sub

        Friend Sub Finish()
            Ended = True
            If Running Then Application.ExitThread()
        End Sub

        ' Paths written with "\" are the host's.
        Friend Function LocalPath(p As String) As String
            Return p.Replace("\"c, Path.DirectorySeparatorChar)
        End Function
    End Module

    Public Module GlobalProperties
        Public ReadOnly Property Forms As FormCollection
            Get
                Return FormList
            End Get
        End Property

        Public ReadOnly Property Tables As TableCollection
            Get
                Return TableList
            End Get
        End Property

        Public ReadOnly Property DataTables As DataTableCollection
            Get
                Return DataTableList
            End Get
        End Property

        ' An image of the project's folder; "" gives none.
        Public Function GetImage(name As String) As Image
            Dim file = Path.Combine(Folder, LocalPath(name))
            If name = "" OrElse Not IO.File.Exists(file) Then Return Nothing
            Using stream = IO.File.OpenRead(file)
                Return New Bitmap(Image.FromStream(stream))
            End Using
        End Function
    End Module

    Public Class FormCollection
        Friend ReadOnly Items As New Dictionary(Of String, WinForm.Form)

        Default Public ReadOnly Property Item(name As String) As WinForm.Form
            Get
                Return Items(name)
            End Get
        End Property
    End Class

    Public Class FormEventArgs
        Public Property Form As WinForm.Form
        Public Property Cancel As Boolean
    End Class

    Public Class ControlEventArgs
        Inherits FormEventArgs
        Public Property Sender As Object
    End Class

    Public Class ControlKeyPressEventArgs
        Inherits ControlEventArgs
        Public Property KeyChar As String
    End Class

    Public Class ControlKeyEventArgs
        Inherits ControlEventArgs
        Public Property KeyCode As Keys
        Public Property Alt As Boolean
    End Class

    Public Class TreeViewEventArgs
        Inherits ControlEventArgs
        Public Property Node As WinForm.TreeNode
    End Class

    Public Class TableEventArgs
        Public Property Table As Table
    End Class

    Public Class EncryptFunction
        ' The hex MD5 of the text.
        Public Shared Function MD5Encrypt(text As String) As String
            Using md5 = Security.Cryptography.MD5.Create()
                Return String.Concat(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
            End Using
        End Function
    End Class

    ' Opens File with the desktop's opener.
    Public Class Process
        Public Property File As String

        Public Sub Start()
            Dim target = Path.GetFullPath(LocalPath(File))
            If Path.DirectorySeparatorChar = "\"c Then
                System.Diagnostics.Process.Start(target)
            Else
                System.Diagnostics.Process.Start("xdg-open", """" & target & """")
            End If
        End Sub
    End Class

    Public Class Syscmd
        Public Shared ReadOnly Project As New ProjectCommands
    End Class

    Public Class ProjectCommands
        ' Closes the forms and ends the program; with save, the changed tables are stored first.
        Public Sub [Exit](Optional save As Boolean = False)
            If save Then DataTableList.Save()
            CloseAll()
            Finish()
        End Sub
    End Class

End Namespace
