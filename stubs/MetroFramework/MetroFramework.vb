' Stand-in for the MetroFramework UI library, which no package registry serves: each control is a
' thin subclass of the Windows Forms control it stands for, with only the members MonitorOC uses.
Imports System.Drawing
Imports System.Windows.Forms

Namespace MetroFramework

    Public Enum MetroColorStyle
        [Default]
        Black
        White
        Silver
        Blue
        Green
        Lime
        Teal
        Orange
        Brown
        Pink
        Magenta
        Purple
        Red
        Yellow
    End Enum
    Public Enum MetroThemeStyle
        [Default]
        Light
        Dark
    End Enum
    Public Enum MetroLabelSize
        Small
        Medium
        Tall
    End Enum
    Public Enum MetroLabelWeight
        Light
        Regular
        Bold
    End Enum
    Public Enum MetroButtonSize
        Small
        Medium
        Tall
    End Enum
    Public Enum MetroButtonWeight
        Light
        Regular
        Bold
    End Enum
    Public Enum MetroComboBoxWeight
        Light
        Regular
        Bold
    End Enum
    Public Enum MetroLinkSize
        Small
        Medium
        Tall
    End Enum

End Namespace

Namespace MetroFramework.Drawing

    Public Class MetroPaint
        ' The accent colour of each style, used for the grid's header.
        Public Shared Function GetStyleColor(style As MetroColorStyle) As Color
            Select Case style
                Case MetroColorStyle.Black : Return Color.FromArgb(0, 0, 0)
                Case MetroColorStyle.White : Return Color.FromArgb(255, 255, 255)
                Case MetroColorStyle.Silver : Return Color.FromArgb(85, 85, 85)
                Case MetroColorStyle.Green : Return Color.FromArgb(0, 177, 89)
                Case MetroColorStyle.Lime : Return Color.FromArgb(142, 188, 0)
                Case MetroColorStyle.Teal : Return Color.FromArgb(0, 170, 173)
                Case MetroColorStyle.Orange : Return Color.FromArgb(243, 119, 53)
                Case MetroColorStyle.Brown : Return Color.FromArgb(165, 81, 0)
                Case MetroColorStyle.Pink : Return Color.FromArgb(231, 113, 189)
                Case MetroColorStyle.Magenta : Return Color.FromArgb(255, 0, 148)
                Case MetroColorStyle.Purple : Return Color.FromArgb(124, 65, 153)
                Case MetroColorStyle.Red : Return Color.FromArgb(209, 17, 65)
                Case MetroColorStyle.Yellow : Return Color.FromArgb(255, 196, 37)
                Case Else : Return Color.FromArgb(0, 174, 219)
            End Select
        End Function
    End Class

End Namespace

Namespace MetroFramework.Forms

    Public Enum MetroFormBorderStyle
        None
        FixedSingle
    End Enum
    Public Enum MetroFormShadowType
        None
        Flat
        DropShadow
        SystemShadow
        AeroShadow
    End Enum

    Public Class MetroForm
        Inherits Form

        ''' <summary>
        ''' Style and ShadowType are only stored here, so no accent colour or shadow is drawn,
        ''' whereas MetroFramework's form draws both.
        ''' </summary>
        Public Property Style As MetroColorStyle = MetroColorStyle.Blue
        Public Property ShadowType As MetroFormShadowType

        Private _border As MetroFormBorderStyle = MetroFormBorderStyle.FixedSingle
        Public Property BorderStyle As MetroFormBorderStyle
            Get
                Return _border
            End Get
            Set(value As MetroFormBorderStyle)
                _border = value
                FormBorderStyle = If(value = MetroFormBorderStyle.None, FormBorderStyle.None, FormBorderStyle.FixedSingle)
            End Set
        End Property

        Public Property Resizable As Boolean
            Get
                Return FormBorderStyle = FormBorderStyle.Sizable
            End Get
            Set(value As Boolean)
                If value Then FormBorderStyle = FormBorderStyle.Sizable Else BorderStyle = _border
            End Set
        End Property
    End Class

End Namespace

Namespace MetroFramework.Controls

    Public Class MetroLabel
        Inherits Label
        Public Property Style As MetroColorStyle

        ' Small, Medium and Tall text, as the label's size names it.
        Private _size As MetroLabelSize = MetroLabelSize.Medium
        Public Property FontSize As MetroLabelSize
            Get
                Return _size
            End Get
            Set(value As MetroLabelSize)
                _size = value
                Font = New Font(Font.FontFamily, {8.0F, 10.0F, 14.0F}(value))
            End Set
        End Property
        ''' <summary>
        ''' FontWeight is stored but the font is never made light or bold, unlike MetroFramework.
        ''' </summary>
        Public Property FontWeight As MetroLabelWeight
    End Class

    Public Class MetroButton
        Inherits Button
        ''' <summary>
        ''' Style, Theme, UseSelectable, FontSize and FontWeight are only stored and change nothing
        ''' on screen, whereas in MetroFramework they set the button's colours and font.
        ''' </summary>
        Public Property Style As MetroColorStyle
        Public Property Theme As MetroThemeStyle
        Public Property UseSelectable As Boolean
        Public Property FontSize As MetroButtonSize
        Public Property FontWeight As MetroButtonWeight
    End Class

    Public Class MetroTextBox
        Inherits TextBox
        Public Property Style As MetroColorStyle
        Public Property UseSelectable As Boolean
        Public Property UseStyleColors As Boolean
        Public Property UseCustomBackColor As Boolean
        Public Property WaterMarkColor As Color
        Public Property WaterMarkFont As Font

        ' The box's own button, placed inside it at its right edge.
        Public ReadOnly Property CustomButton As New MetroButton With {.Text = "...", .Visible = False, .Cursor = Cursors.Default}
        Public Event ButtonClick(sender As Object, e As EventArgs)

        Public Sub New()
            Controls.Add(CustomButton)
            AddHandler CustomButton.Click, Sub(s, e) RaiseEvent ButtonClick(Me, e)
        End Sub

        Public Property ShowButton As Boolean
            Get
                Return CustomButton.Visible
            End Get
            Set(value As Boolean)
                CustomButton.Visible = value
            End Set
        End Property

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            CustomButton.Size = New Size(ClientSize.Height, ClientSize.Height)
            CustomButton.Location = New Point(ClientSize.Width - ClientSize.Height, 0)
        End Sub
    End Class

    Public Class MetroComboBox
        Inherits ComboBox
        Public Property Style As MetroColorStyle
        Public Property UseSelectable As Boolean
        Public Property UseCustomBackColor As Boolean
        Public Property FontWeight As MetroComboBoxWeight

        ' A list to pick from, not a box to type in.
        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub
    End Class

    Public Class MetroProgressBar
        Inherits ProgressBar
        ''' <summary>
        ''' Shadows hides ProgressBar.Style, so through this type Style is a colour setting that
        ''' changes nothing, and the bar keeps the plain Windows look instead of MetroFramework's
        ''' colouring.
        ''' </summary>
        Public Shadows Property Style As MetroColorStyle
    End Class

    Public Class MetroGrid
        Inherits DataGridView
        ''' <summary>
        ''' The three properties are only stored, and the grid draws as a plain DataGridView,
        ''' whereas MetroFramework's grid colours itself by its style.
        ''' </summary>
        Public Property Style As MetroColorStyle
        Public Property UseCustomBackColor As Boolean
        Public Property UseCustomForeColor As Boolean
    End Class

    Public Class MetroToggle
        Inherits CheckBox
        Public Property Style As MetroColorStyle
        Public Property UseSelectable As Boolean
        Public Property FontSize As MetroLinkSize

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
            Text = "Off"
        End Sub

        ' Drawn as a switch: a track filled with the style's colour when on, its text inside.
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.Clear(Parent.BackColor)
            Dim rcTrack As New Rectangle(Width - 44, (Height - 18) \ 2, 42, 18)
            Using brTrack As New SolidBrush(If(Checked, Drawing.MetroPaint.GetStyleColor(Style), Color.Gray))
                e.Graphics.FillRectangle(brTrack, rcTrack)
            End Using
            TextRenderer.DrawText(e.Graphics, Text, Font, rcTrack, Color.White, TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter)
        End Sub

        ' The switch shows its state as On or Off.
        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            Text = If(Checked, "On", "Off")
            MyBase.OnCheckedChanged(e)
        End Sub
    End Class

End Namespace
