''' <summary>
''' Holds plain auto-implemented properties whose names and types match Windows Forms form and
''' control members. Each property has its own hidden backing field and no logic, so assigning one
''' never changes any other. Nothing in this class reads or writes them. Each value is whatever a
''' caller last assigned, or its type's default until then: Nothing, False, zero, or an all-default
''' structure.
''' </summary>
Public Class myForm

    Public Property AcceptButton As IButtonControl

    Public Property ActiveMdiChild As Form

    Public Property AllowTransparency As Boolean

    Public Property AutoScale As Boolean

    Public Property AutoScaleBaseSize As Size

    Public Property AutoScroll As Boolean

    Public Property AutoSize As Boolean

    Public Property AutoSizeMode As AutoSizeMode

    Public Property AutoValidate As AutoValidate

    ''' <summary>
    ''' Starts as the default Color structure, which is Color.Empty, not a visible colour.
    ''' </summary>
    Public Property BackColor As Color

    ''' <summary>
    ''' Enum-typed properties here start at value 0, so this one starts as FormBorderStyle.None, not
    ''' the Sizable border a new Form gets.
    ''' </summary>
    Public Property FormBorderStyle As FormBorderStyle

    Public Property CancelButton As IButtonControl

    Public Property ClientSize As Size

    Public Property ControlBox As Boolean

    Public Property DesktopBounds As Rectangle

    Public Property DesktopLocation As Point

    Public Property DialogResult As DialogResult

    Public Property HelpButton As Boolean

    Public Property Icon As Icon

    Public Property IsMdiChild As Boolean

    Public Property IsMdiContainer As Boolean

    Public Property IsRestrictedWindow As Boolean

    Public Property KeyPreview As Boolean

    ''' <summary>
    ''' Location, Left, Top, Bounds and DesktopLocation are separate fields, so assigning Location
    ''' as (10, 20) leaves Left and Top at 0.
    ''' </summary>
    Public Property Location As Point

    Public Property MaximumSize As Size

    Public Property MainMenuStrip As MenuStrip

    Public Property Margin As Padding

    Public Property Menu As MainMenu

    Public Property MinimumSize As Size

    Public Property MaximizeBox As Boolean

    ''' <summary>
    ''' Typed as a single Form, so it holds at most one reference, and each assignment replaces the
    ''' last one.
    ''' </summary>
    Public Property MdiChildren As Form

    Public Property MdiParent As Form

    Public Property MergedMenu As MainMenu

    Public Property MinimizeBox As Boolean

    Public Property Modal As Boolean

    ''' <summary>
    ''' A Double that stays 0.0 until assigned, and nothing here limits it to any range.
    ''' </summary>
    Public Property Opacity As Double

    Public Property OwnedForms As Form

    Public Property Owner As Form

    Public Property RestoreBounds As Rectangle

    Public Property RightToLeftLayout As Boolean

    Public Property ShowInTaskbar As Boolean

    Public Property ShowIcon As Boolean

    ''' <summary>
    ''' Size, Width, Height and ClientSize are not kept in step, so setting Size to 300 by 200
    ''' leaves Width and Height at 0.
    ''' </summary>
    Public Property Size As Size

    Public Property SizeGripStyle As SizeGripStyle

    Public Property StartPosition As FormStartPosition

    Public Property TabIndex As Integer

    Public Property TabStop As Boolean

    ''' <summary>
    ''' Starts as Nothing rather than an empty string, so code that reads Text must allow for
    ''' Nothing.
    ''' </summary>
    Public Property Text As String

    Public Property TopLevel As Boolean

    Public Property TopMost As Boolean

    Public Property TransparencyKey As Color

    Public Property WindowState As FormWindowState

    Public Property AutoScaleDimensions As SizeF

    Public Property AutoScaleMode As AutoScaleMode

    Public Property BindingContext As BindingContext

    Public Property ActiveControl As Control

    Public Property CurrentAutoScaleDimensions As SizeF

    Public Property ParentForm As Form

    Public Property AutoScrollMargin As Size

    Public Property AutoScrollPosition As Point

    Public Property AutoScrollMinSize As Size

    Public Property DisplayRectangle As Rectangle

    Public Property HorizontalScroll As HScrollProperties

    Public Property VerticalScroll As VScrollProperties

    Public Property AccessibleDefaultActionDescription As String

    Public Property AccessibleDescription As String

    Public Property AccessibleName As String

    Public Property AccessibleRole As AccessibleRole

    Public Property AllowDrop As Boolean

    ''' <summary>
    ''' AnchorStyles is a flags enum, so Top Or Left stores 5 (1 Or 4), and the starting value 0 is
    ''' AnchorStyles.None.
    ''' </summary>
    Public Property Anchor As AnchorStyles

    Public Property AutoScrollOffset As Point

    Public Property LayoutEngine As Layout.LayoutEngine

    Public Property BackgroundImage As Image

    Public Property BackgroundImageLayout As ImageLayout

    Public Property Bottom As Integer

    Public Property Bounds As Rectangle

    Public Property CanFocus As Boolean

    Public Property CanSelect As Boolean

    Public Property Capture As Boolean

    Public Property CausesValidation As Boolean

    Public Property ClientRectangle As Rectangle

    Public Property CompanyName As String

    Public Property ContainsFocus As Boolean

    Public Property ContextMenu As ContextMenu

    Public Property ContextMenuStrip As ContextMenuStrip

    Public Property Created As Boolean

    Public Property Cursor As Cursor

    Public Property DataBindings As ControlBindingsCollection

    ''' <summary>
    ''' Status-style members such as IsDisposed, Created, Focused and InvokeRequired are ordinary
    ''' settable Booleans here, with no link to any window's real state.
    ''' </summary>
    Public Property IsDisposed As Boolean

    Public Property Disposing As Boolean

    Public Property Dock As DockStyle

    Public Property Enabled As Boolean

    Public Property Focused As Boolean

    Public Property Font As Font

    Public Property ForeColor As Color

    ''' <summary>
    ''' Starts as IntPtr.Zero, and this class never fills it from an actual window.
    ''' </summary>
    Public Property Handle As IntPtr

    Public Property HasChildren As Boolean

    Public Property Height As Integer

    Public Property IsHandleCreated As Boolean

    Public Property InvokeRequired As Boolean

    Public Property IsAccessible As Boolean

    Public Property IsMirrored As Boolean

    Public Property Left As Integer

    Public Property Name As String

    Public Property Parent As Control

    Public Property ProductName As String

    Public Property ProductVersion As String

    Public Property RecreatingHandle As Boolean

    Public Property Region As Region

    Public Property Right As Integer

    Public Property RightToLeft As RightToLeft

    ''' <summary>
    ''' Accepts any object, and it starts as Nothing.
    ''' </summary>
    Public Property Tag As Object

    Public Property Top As Integer

    Public Property TopLevelControl As Control

    Public Property UseWaitCursor As Boolean

    Public Property Visible As Boolean

    Public Property Width As Integer

    Public Property WindowTarget As IWindowTarget

    Public Property PreferredSize As Size

    ''' <summary>
    ''' Padding and Margin are separate structures that both start with all edges at zero, so
    ''' setting one leaves the other unchanged.
    ''' </summary>
    Public Property Padding As Padding

    Public Property ImeMode As ImeMode

End Class
