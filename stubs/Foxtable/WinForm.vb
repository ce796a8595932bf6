' Stand-in for the Foxtable host: the project's forms and controls, built from the project file
' on real Windows Forms controls. Each control shows its name beside it.
Imports System.Drawing
Imports System.Xml.Linq

Namespace Foxtable.WinForm

    Public Class Form
        Public ReadOnly Name As String
        Public BaseForm As System.Windows.Forms.Form
        Private ReadOnly Definition As XElement
        Private ReadOnly Map As New Dictionary(Of String, Control)

        Friend Sub New(definition As XElement)
            Me.Definition = definition
            Name = definition.@name
            Build()
        End Sub

        Public ReadOnly Property Controls(name As String) As Object
            Get
                Return Map(name)
            End Get
        End Property

        Public ReadOnly Property Opened As Boolean
            Get
                Return BaseForm.Visible
            End Get
        End Property

        ''' <summary>
        ''' The x and y arguments are ignored in this stub: the form always opens centred on the
        ''' screen at 1000 by 700, whereas Foxtable's Open places the form at the given position.
        ''' </summary>
        Public Sub Open(Optional x As Integer = 0, Optional y As Integer = 0)
            If Opened Then
                BaseForm.Activate()
                Return
            End If
            If BaseForm.IsDisposed Then Build()
            BaseForm.Show()
            Host.Raise(Definition.@AfterLoad, New FormEventArgs With {.Form = Me})
        End Sub

        Public Sub Close()
            BaseForm.Close()
        End Sub

        Private Sub Build()
            Map.Clear()
            BaseForm = New System.Windows.Forms.Form With {.Text = Name, .Width = 1000, .Height = 700, .KeyPreview = True, .StartPosition = FormStartPosition.CenterScreen}
            Dim body As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
            BaseForm.Controls.Add(body)
            AddControls(Definition, body)
            AddHandler BaseForm.FormClosing,
                Sub(s, e)
                    If Host.Exiting Then Return
                    Dim args As New FormEventArgs With {.Form = Me}
                    Host.Raise(Definition.@BeforeClose, args)
                    e.Cancel = args.Cancel
                End Sub
            AddHandler BaseForm.FormClosed, Sub() Host.CheckEnd()
            AddHandler BaseForm.KeyDown,
                Sub(s, e)
                    Dim args As New ControlKeyEventArgs With {.Form = Me, .Sender = Me, .KeyCode = e.KeyCode, .Alt = e.Alt}
                    Host.Raise(Definition.@KeyDown, args)
                    e.Handled = args.Cancel
                    e.SuppressKeyPress = args.Cancel
                End Sub
        End Sub

        Private Sub AddControls(parent As XElement, into As System.Windows.Forms.Control)
            For Each x In parent.Elements()
                Dim c = Control.Create(x, Me)
                Map(c.Name) = c
                into.Controls.Add(c.Holder)
                If TypeOf c Is Panel Then AddControls(x, c.BaseControl)
            Next
        End Sub
    End Class

    Public Class Control
        Public ReadOnly Name As String
        Public BaseControl As System.Windows.Forms.Control
        Friend Holder As System.Windows.Forms.Control
        Protected ReadOnly Form As Form
        Protected ReadOnly Definition As XElement
        Private _Visible As Boolean = True

        Protected Sub New(definition As XElement, form As Form, base As System.Windows.Forms.Control)
            Me.Definition = definition
            Me.Form = form
            Name = definition.@name
            BaseControl = base
            ' A button, check box or group box shows its name as its own text; others get a label.
            Dim captioned = TypeOf base Is System.Windows.Forms.ButtonBase OrElse TypeOf base Is System.Windows.Forms.GroupBox
            base.Text = If(definition.@text, If(captioned, Name, ""))
            If captioned Then
                Holder = base
            Else
                Holder = New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
                Holder.Controls.Add(New System.Windows.Forms.Label With {.Text = Name, .AutoSize = True, .ForeColor = Color.Gray})
                Holder.Controls.Add(base)
            End If
            Connect("Click", Sub(h) AddHandler base.Click, h)
            Connect("TextChanged", Sub(h) AddHandler base.TextChanged, h)
            Connect("Enter", Sub(h) AddHandler base.Enter, h)
            Connect("Leave", Sub(h) AddHandler base.Leave, h)
            If definition.@Validating IsNot Nothing Then
                AddHandler base.Validating,
                    Sub(s, e)
                        Dim args As New ControlEventArgs With {.Form = form, .Sender = Me}
                        Host.Raise(definition.@Validating, args)
                        e.Cancel = args.Cancel
                    End Sub
            End If
            If definition.@KeyPress IsNot Nothing Then
                AddHandler base.KeyPress,
                    Sub(s, e)
                        Dim args As New ControlKeyPressEventArgs With {.Form = form, .Sender = Me, .KeyChar = e.KeyChar}
                        Host.Raise(definition.@KeyPress, args)
                        e.Handled = args.Cancel
                    End Sub
            End If
        End Sub

        Private Sub Connect(kind As String, add As Action(Of EventHandler))
            If Definition.Attribute(kind) Is Nothing Then Return
            add(Sub() Host.Raise(Definition.Attribute(kind).Value, New ControlEventArgs With {.Form = Form, .Sender = Me}))
        End Sub

        Friend Shared Function Create(x As XElement, form As Form) As Control
            Dim c As Control
            Select Case x.Name.LocalName
                Case "TextBox" : c = New TextBox(x, form)
                Case "Label" : c = New Label(x, form)
                Case "Button" : c = New Button(x, form)
                Case "PictureBox" : c = New PictureBox(x, form)
                Case "CheckBox" : c = New CheckBox(x, form)
                Case "RadioButton" : c = New RadioButton(x, form)
                Case "ComboBox" : c = New ComboBox(x, form)
                Case "DateTimePicker" : c = New DateTimePicker(x, form)
                Case "TreeView" : c = New TreeView(x, form)
                Case "Table" : c = New Table(x, form)
                Case Else : c = New Panel(x, form)
            End Select
            ' The form's first state: enabled="False", visible="False", checked="True".
            If x.@enabled = "False" Then c.Enabled = False
            If x.@visible = "False" Then c.Visible = False
            If x.@checked = "True" Then CObj(c).Checked = True
            Return c
        End Function

        Public Property Text As String
            Get
                Return BaseControl.Text
            End Get
            Set(value As String)
                BaseControl.Text = value
            End Set
        End Property

        ' The text, or Nothing when it is empty.
        Public Overridable Property Value As Object
            Get
                Return If(BaseControl.Text = "", Nothing, BaseControl.Text)
            End Get
            Set(value As Object)
                BaseControl.Text = If(value Is Nothing, "", value.ToString())
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return BaseControl.Enabled
            End Get
            Set(value As Boolean)
                BaseControl.Enabled = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(value As Boolean)
                _Visible = value
                Holder.Visible = value
            End Set
        End Property
    End Class

    Public Class TextBox
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New System.Windows.Forms.TextBox With {.Width = 150, .UseSystemPasswordChar = x.@password IsNot Nothing})
        End Sub

        Public Property SelectedText As String
            Get
                Return DirectCast(BaseControl, System.Windows.Forms.TextBox).SelectedText
            End Get
            Set(value As String)
                DirectCast(BaseControl, System.Windows.Forms.TextBox).SelectedText = value
            End Set
        End Property
    End Class

    Public Class Label
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New System.Windows.Forms.Label With {.AutoSize = True, .MinimumSize = New Size(40, 0)})
            If x.@bind IsNot Nothing Then GlobalProperties.Tables(x.@bind.Split("."c)(0)).Bound.Add(New KeyValuePair(Of Control, String)(Me, x.@bind.Split("."c)(1)))
        End Sub
    End Class

    Public Class Button
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New System.Windows.Forms.Button With {.AutoSize = True})
        End Sub

        Public Sub PerformClick()
            If BaseControl.Enabled AndAlso BaseControl.Visible Then DirectCast(BaseControl, System.Windows.Forms.Button).PerformClick()
        End Sub
    End Class

    Public Class PictureBox
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New System.Windows.Forms.PictureBox With {.Size = New Size(24, 24), .SizeMode = PictureBoxSizeMode.Zoom})
        End Sub

        Public Property Image As Image
            Get
                Return DirectCast(BaseControl, System.Windows.Forms.PictureBox).Image
            End Get
            Set(value As Image)
                DirectCast(BaseControl, System.Windows.Forms.PictureBox).Image = value
            End Set
        End Property
    End Class

    ' A check box or radio button.
    Public MustInherit Class CheckControl
        Inherits Control

        Protected Sub New(x As XElement, form As Form, base As System.Windows.Forms.ButtonBase)
            MyBase.New(x, form, base)
            base.AutoSize = True
        End Sub

        Public Property Checked As Boolean
            Get
                Return CObj(BaseControl).Checked
            End Get
            Set(value As Boolean)
                CObj(BaseControl).Checked = value
            End Set
        End Property
    End Class

    Public Class CheckBox
        Inherits CheckControl

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New System.Windows.Forms.CheckBox)
        End Sub
    End Class

    Public Class RadioButton
        Inherits CheckControl

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New System.Windows.Forms.RadioButton)
        End Sub
    End Class

    Public Class ComboBox
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New Box With {.Width = 150})
            If x.@list IsNot Nothing Then ComboList = x.@list
        End Sub

        ' The selection follows the text (the item's index, or none), and every change of the
        ' text raises TextChanged once.
        Private Class Box
            Inherits System.Windows.Forms.ComboBox
            Private Quiet As Boolean

            Public Overrides Property Text As String
                Get
                    Return MyBase.Text
                End Get
                Set(value As String)
                    Dim old = MyBase.Text
                    Quiet = True
                    SelectedIndex = Items.IndexOf(value)
                    MyBase.Text = value
                    Quiet = False
                    If MyBase.Text <> old Then OnTextChanged(EventArgs.Empty)
                End Set
            End Property

            Protected Overrides Sub OnTextChanged(e As EventArgs)
                If Not Quiet Then MyBase.OnTextChanged(e)
            End Sub
        End Class

        ' The choices, "a|b|c".
        Public Property ComboList As String
            Get
                Return String.Join("|", DirectCast(BaseControl, System.Windows.Forms.ComboBox).Items.Cast(Of Object))
            End Get
            Set(value As String)
                Dim box = DirectCast(BaseControl, System.Windows.Forms.ComboBox)
                box.Items.Clear()
                If value <> "" Then box.Items.AddRange(value.Split("|"c))
            End Set
        End Property
    End Class

    Public Class DateTimePicker
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New System.Windows.Forms.DateTimePicker With {.Format = DateTimePickerFormat.Short, .ShowCheckBox = True, .Width = 130})
        End Sub

        ' The date, or Nothing when the box is unticked (empty).
        Public Overrides Property Value As Object
            Get
                Dim box = DirectCast(BaseControl, System.Windows.Forms.DateTimePicker)
                Return If(box.Checked, CObj(box.Value.Date), Nothing)
            End Get
            Set(value As Object)
                Dim box = DirectCast(BaseControl, System.Windows.Forms.DateTimePicker)
                box.Checked = value IsNot Nothing
                If value IsNot Nothing Then box.Value = CDate(value)
            End Set
        End Property
    End Class

    Public Class TreeNode
        Friend ReadOnly Node As System.Windows.Forms.TreeNode

        Friend Sub New(node As System.Windows.Forms.TreeNode)
            Me.Node = node
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return Node.Text
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return Node.Level
            End Get
        End Property

        Public ReadOnly Property FullPath As String
            Get
                Return Node.FullPath
            End Get
        End Property
    End Class

    Public Class TreeView
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New System.Windows.Forms.TreeView With {.Width = 180, .Height = 250, .PathSeparator = "\", .HideSelection = False})
            AddHandler DirectCast(BaseControl, System.Windows.Forms.TreeView).AfterSelect,
                Sub(s, e) Host.Raise(x.@AfterSelectNode, New TreeViewEventArgs With {.Form = form, .Sender = Me, .Node = New TreeNode(e.Node)})
        End Sub

        ' One level a column, "col|col", from the table's loaded rows.
        Public Sub BuildTree(table As String, columns As String)
            Dim tree = DirectCast(BaseControl, System.Windows.Forms.TreeView)
            tree.Nodes.Clear()
            For Each r As System.Data.DataRow In GlobalProperties.DataTables(table).Loaded.Rows
                If r.RowState = System.Data.DataRowState.Deleted Then Continue For
                Dim nodes = tree.Nodes
                For Each c In columns.Split("|"c)
                    Dim text = r(c).ToString()
                    If Not nodes.ContainsKey(text) Then nodes.Add(text, text)
                    nodes = nodes(text).Nodes
                Next
            Next
        End Sub

        Public ReadOnly Property SelectedNode As TreeNode
            Get
                Dim n = DirectCast(BaseControl, System.Windows.Forms.TreeView).SelectedNode
                Return If(n Is Nothing, Nothing, New TreeNode(n))
            End Get
        End Property
    End Class

    ' A grid showing Tables(table); a click on a row makes it the table's current row.
    Public Class Table
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, New DataGridView With {.Width = 900, .Height = 260, .ReadOnly = True, .AllowUserToAddRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .RowHeadersWidth = 24})
            Dim grid = DirectCast(BaseControl, DataGridView)
            Dim model = GlobalProperties.Tables(x.@table)
            model.Grids.Add(grid)
            AddHandler grid.CurrentCellChanged,
                Sub()
                    If Not Host.Filling AndAlso grid.CurrentCell IsNot Nothing Then model.Position = grid.CurrentCell.RowIndex
                End Sub
            AddHandler grid.Disposed, Sub() model.Grids.Remove(grid)
            model.Position = model.Position
        End Sub
    End Class

    Public Class Panel
        Inherits Control

        Friend Sub New(x As XElement, form As Form)
            MyBase.New(x, form, If(x.Name.LocalName = "GroupBox", New System.Windows.Forms.GroupBox With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}, New System.Windows.Forms.Panel))
            Dim inner As New FlowLayoutPanel With {.AutoSize = True, .MinimumSize = New Size(940, 30), .MaximumSize = New Size(940, 0), .Location = New Point(3, 16)}
            If TypeOf BaseControl Is System.Windows.Forms.GroupBox Then
                BaseControl.Controls.Add(inner)
                BaseControl = inner
            Else
                inner.BorderStyle = BorderStyle.FixedSingle
                Holder.Controls.Remove(BaseControl)
                Holder.Controls.Add(inner)
                BaseControl = inner
            End If
        End Sub
    End Class

End Namespace
