<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SevenZip
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    'Для поддержки конструктора компонентов необходима следующая процедура
    'Её можно изменить в конструкторе компонентов.  
    'Не изменяйте её в редакторе исходного кода.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Обязательная для конструктора форм Windows поддержка
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'Этот вызов является обязательным для конструктора форм Windows.
        Me.InitializeComponent()

    End Sub

    'Компонент переопределяет метод Dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Обязательная для конструктора форм Windows
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows
    'Для ее изменения, используйте конструктор форм Windows.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SevenZip))
        Me.Tab1 = Me.Factory.CreateRibbonTab()
        Me.Group1 = Me.Factory.CreateRibbonGroup()
        Me.Separator1 = Me.Factory.CreateRibbonSeparator()
        Me.Separator2 = Me.Factory.CreateRibbonSeparator()
        Me.Separator4 = Me.Factory.CreateRibbonSeparator()
        Me.Separator3 = Me.Factory.CreateRibbonSeparator()
        Me.ToggleButton1 = Me.Factory.CreateRibbonToggleButton()
        Me.ToggleButton2 = Me.Factory.CreateRibbonToggleButton()
        Me.Button2 = Me.Factory.CreateRibbonButton()
        Me.Button1 = Me.Factory.CreateRibbonButton()
        Me.Button3 = Me.Factory.CreateRibbonButton()
        Me.Tab1.SuspendLayout()
        Me.Group1.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.Group1)
        Me.Tab1.Label = "7-zip"
        Me.Tab1.Name = "Tab1"
        '
        'Group1
        '
        Me.Group1.Items.Add(Me.ToggleButton1)
        Me.Group1.Items.Add(Me.Separator1)
        Me.Group1.Items.Add(Me.ToggleButton2)
        Me.Group1.Items.Add(Me.Separator2)
        Me.Group1.Items.Add(Me.Button2)
        Me.Group1.Items.Add(Me.Separator4)
        Me.Group1.Items.Add(Me.Button1)
        Me.Group1.Items.Add(Me.Separator3)
        Me.Group1.Items.Add(Me.Button3)
        Me.Group1.Label = "Параметры"
        Me.Group1.Name = "Group1"
        '
        'Separator1
        '
        Me.Separator1.Name = "Separator1"
        '
        'Separator2
        '
        Me.Separator2.Name = "Separator2"
        '
        'Separator4
        '
        Me.Separator4.Name = "Separator4"
        '
        'Separator3
        '
        Me.Separator3.Name = "Separator3"
        '
        'ToggleButton1
        '
        Me.ToggleButton1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ToggleButton1.Image = My.Resources.Resource1._7zipAr
        Me.ToggleButton1.Label = "Сжатие"
        Me.ToggleButton1.Name = "ToggleButton1"
        Me.ToggleButton1.ScreenTip = "Включить/Отключить сжатие вложений исходящей почты"
        Me.ToggleButton1.ShowImage = True
        Me.ToggleButton1.SuperTip = "При нажатой кнопке сжатие включено!"
        '
        'ToggleButton2
        '
        Me.ToggleButton2.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ToggleButton2.Image = CType(resources.GetObject("ToggleButton2.Image"), System.Drawing.Image)
        Me.ToggleButton2.Label = "Шифр"
        Me.ToggleButton2.Name = "ToggleButton2"
        Me.ToggleButton2.ScreenTip = "Включить/Отключить шифрование вложений исходящей почты"
        Me.ToggleButton2.ShowImage = True
        Me.ToggleButton2.SuperTip = "При нажатой кнопке шифрование включено!"
        '
        'Button2
        '
        Me.Button2.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.Label = "Опции"
        Me.Button2.Name = "Button2"
        Me.Button2.ShowImage = True
        Me.Button2.SuperTip = "Дополнительные настройки"
        '
        'Button1
        '
        Me.Button1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Label = "Инфо"
        Me.Button1.Name = "Button1"
        Me.Button1.ShowImage = True
        Me.Button1.SuperTip = "Информация о программе"
        '
        'Button3
        '
        Me.Button3.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button3.Image = CType(resources.GetObject("Button3.Image"), System.Drawing.Image)
        Me.Button3.Label = "Регистрация"
        Me.Button3.Name = "Button3"
        Me.Button3.ShowImage = True
        Me.Button3.SuperTip = "Без регистрации отключены опции- каждый файл в отдельный архив и отключение подпи" & _
    "си о программе !"
        '
        'SevenZip
        '
        Me.Name = "SevenZip"
        Me.RibbonType = "Microsoft.Outlook.Explorer, Microsoft.Outlook.Mail.Compose"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.Group1.ResumeLayout(False)
        Me.Group1.PerformLayout()

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Group1 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents ToggleButton1 As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents ToggleButton2 As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents Separator1 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Button1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Separator2 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Button2 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Separator4 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Button3 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Separator3 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
End Class

<System.Diagnostics.DebuggerNonUserCode()> _
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property Ribbon1() As SevenZip
        Get
            Return Me.GetRibbon(Of SevenZip)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub

    Default Friend ReadOnly Property Item(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As ThisRibbonCollection
        Get
            Return Me.GetRibbonContextCollection(Of ThisRibbonCollection)(inspector)
        End Get
    End Property

    Default Friend ReadOnly Property Item(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As ThisRibbonCollection
        Get
            Return Me.GetRibbonContextCollection(Of ThisRibbonCollection)(explorer)
        End Get
    End Property
End Class
