' Draws a value button as a user control: a caption, an optional value column or value image, an
' optional bitmap at the right, and a progress strip along the bottom. RefreshButton paints all of
' it into the Image of the child control pic and then invalidates pic. Value changes go through
' SetValue, which trims them with TrimValue, raises the cancellable BeforeValueChanged, stores the
' value, repaints and raises ValueChanged. Active changes take the same path through SetActive.
' Mouse handlers on pic turn a drag or click on the strip into a value, a click above it into an
' Active toggle, and wheel notches into steps. SetValue and SetActive switch the shared
' m_AutoRefresh flag off while they raise some of their events, then restore it before a single
' repaint; pic's events are re-raised as this control's own events.
Option Explicit On
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Math

Public Class ucButton
#Region "Declarations"
    ''' <summary>
    ''' Returned unchanged by the read-only Version property.
    ''' </summary>
    Private Const ucControl_Version As String = "1.1.7"

    Dim m_ButtonText As String = "ucButton"
    Dim m_BackColor As Color = Color.FromArgb(220, 220, 220)
    Dim m_Value As Single = 0
    Dim m_StepValue As Single = 1
    ''' <summary>
    ''' Pixel width of the value column at the left of the button; -1 means RefreshButton must
    ''' measure it again through GetValueWidth. The ValueArray setter resets it to -1 so that new
    ''' labels get measured.
    ''' </summary>
    Dim ValueWidth As Integer = -1
    ''' <summary>
    ''' Height in pixels of the strip at the bottom, exposed as ShowProgressBar. It is subtracted
    ''' from the control height whenever text or images are centred, so they stay above the strip.
    ''' </summary>
    Dim m_ProgressBarHeight As Integer = 10
    Dim m_Bitmap As Bitmap
    Dim m_MouseOverActive As Boolean
    Dim m_MouseOverProgressbarActive As Boolean
    Dim m_Active As Boolean
    Dim m_Min As Single = 0
    Dim m_Max As Single = 100
    Dim m_OptionalOffText As String = ""
    Dim m_ProgressBitmapOn As Bitmap
    Dim m_ProgressBitmapOff As Bitmap
    ''' <summary>
    ''' Set on each mouse-down on pic. pic_MouseMove drags only while its X is above -1, and it
    ''' stores the last X that changed the value.
    ''' </summary>
    Dim OldMousePos As Point
    ''' <summary>
    ''' Runs 0 to 3 under TimerBlink_Tick. It picks the stripe pattern in GetNewTexture and the
    ''' BlinkBitmap slot that holds that texture.
    ''' </summary>
    Dim BlinkIndex As Integer
    Dim m_DefaultValue As Single
    ''' <summary>
    ''' -1 means "no user limit" for UserMin and UserMax, so -1 itself can never be stored as a real
    ''' limit; any other value narrows the range inside Min..Max.
    ''' </summary>
    Dim m_UserMin As Single = -1
    Dim m_UserMax As Single = -1
    ''' <summary>
    ''' Labels for the values, indexed by Value - Min. Nothing means the value column shows the
    ''' rounded number and CreateContextMenu builds no menu.
    ''' </summary>
    Dim m_ValueArray As List(Of String)
    Dim m_UseAsSlider As Boolean
    Dim m_TrueColorProgressbar As Boolean
    Dim m_ActiveOnChangeValue As Boolean
    Dim m_AlwaysInActiveState As Boolean
    Dim m_ValueImageList As ImageList
    Dim m_AllowScrollThroughtMinMax As Boolean
    Dim m_EditableValues As Boolean
    ''' <summary>
    ''' Stays False until EditableValues is first set to True; that first True only sets this flag
    ''' and adds the EDIT menu item.
    ''' </summary>
    Dim m_CanEditValues As Boolean = False
    Dim m_ComSendValue As String ' No more in use
    Dim m_ComReceiveValue As String 'No more in use
    Dim m_ComSendState As String 'No more in use
    Dim m_ComReceiveState As String 'No more in use
    Dim m_SoundEffect As Boolean
    Dim m_DecimalPaintCount As Integer = 1
    ''' <summary>
    ''' Takes the control's Font at construction time, so later changes to Font do not reach the
    ''' painting unless ButtonFont is set as well.
    ''' </summary>
    Dim m_ButtonFont As Font = Font
    Dim m_ButtonContextMenuStrip As ContextMenuStrip
    ''' <summary>
    ''' Four slots, one for each BlinkIndex. GetNewTexture disposes the bitmap left in a slot from
    ''' four ticks earlier before storing the new one.
    ''' </summary>
    Dim BlinkBitmap(3) As Bitmap
    ''' <summary>
    ''' When True, RefreshButton paints even while m_AutoRefresh is off.
    ''' </summary>
    Dim DoARefreshNow As Boolean
    Dim m_AutoRefresh As Boolean = True
    Dim m_ComIsSynchronized As Boolean = True
    Dim m_SmoothValue As Boolean
    ''' <summary>
    ''' True while the user types into ValToolStripMenuItem, so that its Paint handler does not
    ''' overwrite the typed text with m_Value. SetValue and a completed TextChanged clear it.
    ''' </summary>
    Dim ContextMenuOnPaintDisabled As Boolean

    Dim WavePlayer As New System.Media.SoundPlayer()
    ''' <summary>
    ''' Plays the queued wave on its tick rather than inside PlayWave.
    ''' </summary>
    Private WithEvents TimerAudio As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Steps the painted value toward m_Value; New sets its interval to 5 ms. Its Tag holds the
    ''' value currently shown.
    ''' </summary>
    Private WithEvents TimerSmooth As New System.Windows.Forms.Timer

    ''' <summary>
    ''' The last stream passed to PlayWave; the same stream again is ignored there.
    ''' </summary>
    Dim OldWaveObject As UnmanagedMemoryStream

    ''' <summary>
    ''' Turning this back on repaints at once. While it is off, the RefreshButton calls made by
    ''' setters return without drawing, unless DoARefreshNow is set.
    ''' </summary>
    Property AutoRefresh As Boolean
        Get
            Return m_AutoRefresh
        End Get
        Set(ByVal value As Boolean)
            m_AutoRefresh = value
            RefreshButton()
        End Set
    End Property

    ''' <summary>
    ''' A handler sets Cancel to True to reject NewValue. FromExternal is True when the value came
    ''' through ValueFromExternal.
    ''' </summary>
    Public Event BeforeValueChanged(ByVal sender As Object, ByVal NewValue As Single, ByRef Cancel As Boolean, ByVal FromExternal As Boolean)
    Public Event ValueChanged(ByVal sender As Object, ByVal NewValue As Single, ByVal FromExternal As Boolean)
    ''' <summary>
    ''' The last argument carries SetActive's FromExternal flag, which is True only for changes made
    ''' through ActiveFromExternal.
    ''' </summary>
    Public Event BeforeActiveChanged(ByVal sender As Object, ByVal NewValue As Boolean, ByRef Cancel As Boolean, ByVal FromInternal As Boolean)
    Public Event ActiveChanged(ByVal sender As Object, ByVal NewValue As Boolean, ByVal FromInternal As Boolean)
    ''' <summary>
    ''' NewValue is passed ByRef, so a handler can replace the text drawn in the value column; it is
    ''' raised only when that column is drawn.
    ''' </summary>
    Public Event BeforeValueIsPainted(ByVal sender As Object, ByRef NewValue As String)
    Public Event EditStart()
    Public Event EditEnd()
    Public Event Sound(ByVal obj As UnmanagedMemoryStream)

    ''' <summary>
    ''' When True, SetValue starts TimerSmooth from the old value, so RefreshButton animates the
    ''' strip and the number toward the new value instead of jumping.
    ''' </summary>
    Property SmoothValue As Boolean
        Get
            Return m_SmoothValue
        End Get
        Set(ByVal value As Boolean)
            m_SmoothValue = value
        End Set
    End Property

    Property ButtonContextMenuStrip As ContextMenuStrip
        Get
            Return m_ButtonContextMenuStrip
        End Get
        Set(ByVal value As ContextMenuStrip)
            m_ButtonContextMenuStrip = value

            ' With no custom strip, the control's own ContextMenuStripOptions serves as the
            ' right-click menu.
            If m_ButtonContextMenuStrip Is Nothing Then
                MyBase.ContextMenuStrip = ContextMenuStripOptions
            Else
                MyBase.ContextMenuStrip = m_ButtonContextMenuStrip
            End If
        End Set
    End Property

    Property ComIsSynchronized As Boolean
        Get
            Return m_ComIsSynchronized
        End Get
        Set(ByVal value As Boolean)
            ' Unchanged values return early, which avoids a needless repaint; when False,
            ' RefreshButton draws an orange double frame.
            If value = m_ComIsSynchronized Then Exit Property
            m_ComIsSynchronized = value
            RefreshButton()
        End Set
    End Property

    Property ButtonFont As Font
        Get
            Return m_ButtonFont
        End Get
        Set(ByVal value As Font)
            m_ButtonFont = value
            RefreshButton()
        End Set
    End Property

    Property ShowProgressBar As Integer
        Get
            Return m_ProgressBarHeight
        End Get
        Set(ByVal value As Integer)
            m_ProgressBarHeight = value
            RefreshButton()
        End Set
    End Property

    ''' <summary>
    ''' Number of decimals that Math.Round keeps for the value column when there is no ValueArray,
    ''' e.g. 12.345 with 1 paints "12.3".
    ''' </summary>
    Property DecimalPaintCount As Integer
        Get
            Return m_DecimalPaintCount
        End Get
        Set(ByVal value As Integer)
            m_DecimalPaintCount = value
            RefreshButton()
        End Set
    End Property

    Property SoundEffect As Boolean
        Get
            Return m_SoundEffect
        End Get
        Set(ByVal value As Boolean)
            m_SoundEffect = value
        End Set
    End Property

    ReadOnly Property Version As String
        Get
            Return ucControl_Version
        End Get
    End Property

    Property ComReceiveState As String
        Get
            If m_ComReceiveState Is Nothing Then Return ""
            Return m_ComReceiveState
        End Get
        Set(ByVal value As String)
            m_ComReceiveState = value
        End Set
    End Property

    Property ComSendState As String
        Get
            If m_ComSendState Is Nothing Then Return ""
            Return m_ComSendState
        End Get
        Set(ByVal value As String)
            m_ComSendState = value
        End Set
    End Property

    Property ComSendValue As String
        Get
            If m_ComSendValue Is Nothing Then Return ""
            Return m_ComSendValue
        End Get
        Set(ByVal value As String)
            m_ComSendValue = value
        End Set
    End Property

    Property ComReceiveValue As String
        Get
            If m_ComReceiveValue Is Nothing Then Return ""
            Return m_ComReceiveValue
        End Get
        Set(ByVal value As String)
            m_ComReceiveValue = value
        End Set
    End Property

    Property EditableValues As Boolean
        Get
            Return m_EditableValues
        End Get
        Set(ByVal value As Boolean)
            ' The first True only arms m_CanEditValues and leaves m_EditableValues False. Only
            ' later sets change editing, and a False before arming does nothing. The menu is
            ' rebuilt every time.
            If m_CanEditValues Then
                m_EditableValues = value
            Else
                If value Then
                    m_CanEditValues = True
                End If
            End If
            CreateContextMenu()
        End Set
    End Property

    Property AllowScrollThroughtMinMax As Boolean
        Get
            Return m_AllowScrollThroughtMinMax
        End Get
        Set(ByVal value As Boolean)
            ' Read by TrimValue: when True, values past one end jump to the other end instead of
            ' being clamped.
            m_AllowScrollThroughtMinMax = value
        End Set
    End Property

    Property ValueImageList As ImageList
        Get
            Return m_ValueImageList
        End Get
        Set(ByVal value As ImageList)
            m_ValueImageList = value
            RefreshButton()
        End Set
    End Property

    Property AlwaysInActiveState As Boolean
        Get
            Return m_AlwaysInActiveState
        End Get
        Set(ByVal value As Boolean)
            ' Forces m_Active to True in SetActive and in the Active getter, and RefreshButton
            ' then skips the blue active overlay.
            m_AlwaysInActiveState = value
        End Set
    End Property

    Property ActiveOnChangeValue As Boolean
        Get
            Return m_ActiveOnChangeValue
        End Get
        Set(ByVal value As Boolean)
            ' When True, every accepted SetValue also sets m_Active directly, without raising
            ' BeforeActiveChanged or ActiveChanged.
            m_ActiveOnChangeValue = value
        End Set
    End Property

    Property TrueColorProgressbar As Boolean
        Get
            Return m_TrueColorProgressbar
        End Get
        Set(ByVal value As Boolean)
            ' When True, the active overlay stops at the top of the progress strip so the strip
            ' keeps its own colours.
            m_TrueColorProgressbar = value
            RefreshButton()
        End Set
    End Property

    Property UseAsSlider As Boolean
        Get
            Return m_UseAsSlider
        End Get
        Set(ByVal value As Boolean)
            ' When True, the strip marks only the cell of the current step instead of filling up
            ' to it.
            m_UseAsSlider = value
            RefreshButton()
        End Set
    End Property

    Property ValueArray As String
        Get
            If m_ValueArray Is Nothing Then Return ""
            ' Returns the labels joined with commas, or "" when there are none.
            Return Join(m_ValueArray.ToArray, ",")
        End Get
        Set(ByVal value As String)
            ' The value must not be Nothing, since its Length is read first. An empty string
            ' clears the list without repainting or rebuilding the menu.
            If value.Length > 0 Then
                If m_ValueArray Is Nothing Then m_ValueArray = New List(Of String)
                m_ValueArray.Clear()
                ' Splits on each comma with no trimming, so "Off, On" yields "Off" and " On"; each
                ' label is reached by index Value - Min.
                m_ValueArray.AddRange(value.Split(CChar(",")))
                ValueWidth = -1
                RefreshButton()
                CreateContextMenu()
            Else
                m_ValueArray = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the width of the value column: at least 30 px, otherwise the widest label plus 2 px.
    ''' For example, a label 34.6 px wide gives CInt(36.6) = 37.
    ''' </summary>
    Private Function GetValueWidth() As Integer
        GetValueWidth = 30
        Dim MyWidth As Integer
        If m_ValueArray IsNot Nothing Then
            ' Measuring needs a Graphics, so a 1x1 image is created when pic has none. It stays in
            ' pic.Image until ucButton_Resize clears it.
            If pic.Image Is Nothing Then pic.Image = New Bitmap(1, 1)
            Using G As Graphics = Graphics.FromImage(pic.Image)
                For N As Integer = 0 To m_ValueArray.Count - 1
                    MyWidth = CInt(G.MeasureString(m_ValueArray.Item(N), m_ButtonFont).Width + 2)
                    If GetValueWidth < MyWidth Then GetValueWidth = MyWidth
                Next
            End Using
        End If
    End Function

    Property UserMax As Single
        Get
            Return m_UserMax
        End Get
        Set(ByVal value As Single)
            ' -1 clears the limit and skips clamping; any other value is clamped into Min..Max,
            ' e.g. 150 with range 0..100 becomes 100.
            If value = -1 Then

            Else
                If value > m_Max Then value = m_Max
                If value < m_Min Then value = m_Min
            End If

            ' Repaints only on change. The current m_Value is not trimmed here; the new limit
            ' applies from the next SetValue.
            If Not m_UserMax = value Then

                m_UserMax = value
                RefreshButton()
            End If
        End Set
    End Property

    Property UserMin As Single
        Get
            Return m_UserMin
        End Get
        Set(ByVal value As Single)
            ' Same rules as UserMax: -1 clears, anything else is clamped into Min..Max, and only a
            ' change repaints.
            If value = -1 Then

            Else
                If value > m_Max Then value = m_Max
                If value < m_Min Then value = m_Min
            End If

            If Not m_UserMin = value Then

                m_UserMin = value
                RefreshButton()
            End If
        End Set
    End Property

    Property DefaultValue As Single
        Get
            Return m_DefaultValue
        End Get
        Set(ByVal value As Single)
            ' Trimmed against the limits that hold at the moment it is set;
            ' ResetToolStripMenuItem_Click later applies it through Value, which trims again.
            value = TrimValue(value)

            m_DefaultValue = value
        End Set
    End Property

    Property ProgressBitmapOff As Bitmap
        Get
            Return m_ProgressBitmapOff
        End Get
        Set(ByVal value As Bitmap)
            ' When set, RefreshButton tiles this bitmap over the part of the strip between the
            ' user limits instead of filling it dark grey.
            m_ProgressBitmapOff = value

            If Not m_ProgressBitmapOff Is Nothing Then
                If m_ProgressBitmapOff.Width > 1 Then

                End If
            End If

            RefreshButton()
        End Set
    End Property

    Property ProgressBitmapOn As Bitmap
        Get
            Return m_ProgressBitmapOn
        End Get
        Set(ByVal value As Bitmap)
            ' When set, RefreshButton tiles this bitmap, mirrored on each repeat, over the filled
            ' part of the strip instead of painting it white.
            m_ProgressBitmapOn = value

            If Not m_ProgressBitmapOn Is Nothing Then
                If m_ProgressBitmapOn.Width > 1 Then

                End If
            End If

            RefreshButton()
        End Set
    End Property

    Property OptionalOffText As String
        Get
            Return m_OptionalOffText
        End Get
        Set(ByVal value As String)
            ' Replaces the caption when the range is one wide and the painted value is Min; it
            ' also replaces the value column text while inactive.
            m_OptionalOffText = value
            RefreshButton()
        End Set
    End Property

    Property Max As Single
        Get
            Return m_Max
        End Get
        Set(ByVal value As Single)
            ' m_Value is lowered directly, with no BeforeValueChanged or ValueChanged; e.g. Value
            ' 80 and Max 50 leave Value at 50 silently. UserMax is not adjusted.
            m_Max = value
            If m_Value > m_Max Then m_Value = m_Max
            RefreshButton()
        End Set
    End Property

    Property Min As Single
        Get
            Return m_Min
        End Get
        Set(ByVal value As Single)
            ' Raises m_Value directly in the same silent way, and leaves UserMin as it is.
            m_Min = value
            If m_Value < m_Min Then m_Value = m_Min
            RefreshButton()
        End Set
    End Property


    Property ActiveFromExternal As Boolean
        Get
            Return Active
        End Get
        Set(ByVal NewActive As Boolean)
            ' Same path as Active, but the events report the change as external.
            SetActive(NewActive, True)
        End Set
    End Property

    ''' <summary>
    ''' Raises BeforeActiveChanged, and unless it is cancelled, stores the state, applies the
    ''' one-wide-range rule and AlwaysInActiveState, and raises ActiveChanged. ActiveChanged fires
    ''' even when the state does not change.
    ''' </summary>
    Private Sub SetActive(ByVal nActive As Boolean, ByVal FromExternal As Boolean)
        Dim MyCancel As Boolean
        RaiseEvent BeforeActiveChanged(Me, nActive, MyCancel, FromExternal)
        If Not MyCancel Then
            ' Repaints are held off while ActiveChanged handlers run, then restored for one
            ' repaint at the end. A cancel returns before m_AutoRefresh is touched.
            Dim MyAuto As Boolean = m_AutoRefresh
            m_AutoRefresh = False

            If Me.m_SoundEffect Then

            End If
            m_Active = nActive
            ' In a range exactly one wide, the state becomes whether the matching end is non-zero.
            ' With 0..1, True gives 1<>0 = True; with -1..0, a request for True gives 0<>0 =
            ' False.
            Dim UseAsBoolean As Boolean = Abs(m_Max - m_Min) = 1
            If UseAsBoolean Then
                If m_Active Then
                    m_Active = m_Max <> 0
                Else
                    m_Active = m_Min <> 0
                End If
            End If
            If m_AlwaysInActiveState Then m_Active = True
            RaiseEvent ActiveChanged(Me, m_Active, FromExternal)
            m_AutoRefresh = MyAuto
            RefreshButton()
        End If
    End Sub

    Property Active As Boolean
        Get
            ' The getter itself writes m_Active, so forced activity holds even if m_Active was
            ' cleared somewhere else.
            If m_AlwaysInActiveState Then m_Active = True
            Return m_Active
        End Get
        Set(ByVal NewActive As Boolean)
            SetActive(NewActive, False)
        End Set
    End Property

    Property Bitmap As Bitmap
        Get
            Return m_Bitmap
        End Get
        Set(ByVal value As Bitmap)
            m_Bitmap = value
            RefreshButton()
        End Set
    End Property

    Property StepValue As Single
        Get
            Return m_StepValue
        End Get
        Set(ByVal value As Single)
            m_StepValue = value
        End Set
    End Property

    Property ValueFromExternal As Single
        Get
            ' Reads the same m_Value as Value.
            Return Value
        End Get
        Set(ByVal value As Single)
            ' FromExternal True makes SetValue skip its unchanged-value exit, so the events fire
            ' even when the value is the same.
            SetValue(value, True)
        End Set
    End Property

    ''' <summary>
    ''' Shared by Value and ValueFromExternal, so both always go through trimming, the cancellable
    ''' event and the repaint.
    ''' </summary>
    Private Sub SetValue(ByVal value As Single, ByVal FromExternal As Boolean)
        value = TrimValue(value)
        ' Internal sets of an unchanged value return without events. External ones always
        ' continue.
        If value = m_Value And Not FromExternal Then Exit Sub

        ' A value set from anywhere lets ValToolStripMenuItem show the value again on its next
        ' Paint.
        ContextMenuOnPaintDisabled = False

        Dim MyAuto As Boolean = m_AutoRefresh
        ' Property changes made inside BeforeValueChanged handlers do not repaint midway. The flag
        ' is restored before Cancel is checked, so a cancel leaves it as it was.
        m_AutoRefresh = False

        Dim MyCancel As Boolean
        RaiseEvent BeforeValueChanged(Me, value, MyCancel, FromExternal)
        m_AutoRefresh = MyAuto

        If Not MyCancel Then


            If SmoothValue Then
                ' The old value becomes the animation start, and m_Value is updated only after
                ' this line. A restart during an animation begins again at the old m_Value, not at
                ' the painted position.
                TimerSmooth.Tag = m_Value
                TimerSmooth.Enabled = True
            End If


            m_Value = value
            ' Sets m_Active directly, with no Active events.
            If m_ActiveOnChangeValue Then m_Active = True
            ' Repaints before ValueChanged, so handlers see the new Value already drawn.
            RefreshButton()
            RaiseEvent ValueChanged(Me, m_Value, FromExternal)
        End If
    End Sub

    Property Value As Single
        Get
            Return m_Value
        End Get
        Set(ByVal value As Single)
            SetValue(value, False)
        End Set
    End Property

    Property ButtonText As String
        Get
            Return m_ButtonText
        End Get
        Set(ByVal value As String)
            m_ButtonText = value
            RefreshButton()
        End Set
    End Property

    Overrides Property Text As String
        Get
            ' Text maps onto ButtonText, so setting Text through the base Control repaints the
            ' caption.
            Return ButtonText
        End Get
        Set(ByVal value As String)
            ButtonText = value
        End Set
    End Property

    Property ButtonBackColor As Color
        Get
            Return m_BackColor
        End Get
        Set(ByVal value As Color)
            m_BackColor = value
            RefreshButton()
        End Set
    End Property

    Private Function ValDelta() As Single
        ' Width of the range, used as the divisor in every value-to-pixel mapping in RefreshButton
        ' and in TimerSmooth_Tick.
        ValDelta = m_Max - m_Min
    End Function

    ''' <summary>
    ''' Repaints the whole button into pic.Image, in this order: background, caption, value column
    ''' or image, bitmap, strip, state frames and overlays, disabled wash, sync frame. Later layers
    ''' cover earlier ones.
    ''' </summary>
    Private Sub RefreshButton()
        If Not m_AutoRefresh And Not DoARefreshNow Then Exit Sub

        ' The image is sized to pic once and reused; only ucButton_Resize clears it so that a new
        ' one is made.
        If pic.Image Is Nothing Then pic.Image = New Bitmap(pic.Width, pic.Height)
        If ValueWidth = -1 Then ValueWidth = GetValueWidth()
        Using G As Graphics = Graphics.FromImage(pic.Image)
            Dim ImageWidth As Integer = 0
            ' A range exactly one wide, such as 0..1 or 5..6, acts as an on/off switch: no value
            ' column and no numeric text.
            Dim UseAsBoolean As Boolean = Abs(m_Max - m_Min) = 1
            Dim Str As String
            Dim Position As Point
            Dim ValuePosition As Point
            Dim ShowValueScreenWidth As Integer = ValueWidth
            Dim MarkerLbound As Integer
            Dim MarkerUbound As Integer
            Dim LineRectangle As Rectangle
            Dim ValueText As String = m_ButtonText
            Dim PaintValue As Single = m_Value
            Dim R As Integer
            Dim GG As Integer
            Dim B As Integer
            'SmoothValueUseex
            If TimerSmooth.Enabled Then
                Try
                    ' While the animation runs, the value in the timer's Tag is painted instead of
                    ' m_Value; if the Tag cannot be read, m_Value is painted.
                    PaintValue = CSng(Val(TimerSmooth.Tag))
                Catch ex As Exception
                    PaintValue = m_Value
                End Try

            End If

            Str = PaintValue.ToString
            If UseAsBoolean Then ShowValueScreenWidth = 0
            If Not m_MouseOverActive Then
                G.Clear(m_BackColor)
            Else
                ' The hover colour adds 18 to each channel, capped at 255: (220,220,220) becomes
                ' (238,238,238), and a channel at 250 becomes 255.
                R = m_BackColor.R + 18
                GG = m_BackColor.G + 18
                B = m_BackColor.B + 18
                If R > 255 Then R = 255
                If GG > 255 Then GG = 255
                If B > 255 Then B = 255
                G.Clear(Color.FromArgb(R, GG, B))
            End If

            If Not m_Bitmap Is Nothing Then ImageWidth = m_Bitmap.Width

            If UseAsBoolean Then
                If PaintValue = m_Min AndAlso OptionalOffText <> "" Then ValueText = OptionalOffText
            End If

            ' Centres the caption in the width left after the value column and the bitmap, then
            ' shifts it past the column. Width 200, column 40, bitmap 16, text 60 gives
            ' (200-40-16-60)/2+40 = 82.
            Position.X = CInt((Me.Width - ShowValueScreenWidth - ImageWidth - G.MeasureString(ValueText, m_ButtonFont).Width) / 2 + ShowValueScreenWidth)
            ' Centred vertically in the height above the strip.
            Position.Y = CInt((Me.Height - m_ProgressBarHeight - G.MeasureString(ValueText, m_ButtonFont).Height) / 2)

            G.DrawString(ValueText, m_ButtonFont, New SolidBrush(Color.Black), Position.X, Position.Y)

            ' The value column is drawn only for ranges wider than one and only when there is no
            ' value image list.
            If Not UseAsBoolean And m_ValueImageList Is Nothing Then
                'Line
                G.FillRectangle(Brushes.WhiteSmoke, New Rectangle(0, 0, ShowValueScreenWidth, Me.Height - m_ProgressBarHeight))
                G.DrawLine(Pens.Gray, ShowValueScreenWidth, 0, ShowValueScreenWidth, Me.Height - m_ProgressBarHeight)

                If m_ValueArray IsNot Nothing Then

                    Try
                        ' Index = value - Min. With Min 1 and labels a,b,c, value 3 gives index 2,
                        ' "c"; value 4 gives 3 > 2, so the number itself is shown.
                        If PaintValue - m_Min <= m_ValueArray.Count - 1 Then
                            Str = m_ValueArray(CInt(PaintValue - m_Min))
                        Else
                            Str = Value.ToString
                        End If

                    Catch ex As Exception
                        ' Errors in lookup, such as a value below Min giving a negative index,
                        ' fall back to the numeric text of m_Value.
                        Str = Value.ToString
                    End Try
                Else
                    Str = Math.Round(PaintValue, DecimalPaintCount).ToString
                End If
                'Create Output:
                RaiseEvent BeforeValueIsPainted(Me, Str)

                If Not m_Active And OptionalOffText.Length > 0 Then Str = OptionalOffText

                ' Centred inside the value column, on the same vertical centre as the caption.
                ValuePosition.X = CInt((ShowValueScreenWidth - G.MeasureString(Str, m_ButtonFont).Width) / 2)
                ValuePosition.Y = CInt((Me.Height - m_ProgressBarHeight - G.MeasureString(Str, m_ButtonFont).Height) / 2)

                G.DrawString(Str, m_ButtonFont, New SolidBrush(Color.FromArgb(0, 0, 0)), ValuePosition.X, ValuePosition.Y)
            End If

            If Not m_ValueImageList Is Nothing Then
                ' Image 0 stands for inactive, otherwise value - Min + 1; with Min 0 and value 2
                ' while active, image 3 is drawn at (1,1).
                Dim ImageIndex As Int16 = Convert.ToInt16(PaintValue - m_Min)
                If m_Active Then
                    ImageIndex = ImageIndex + 1
                Else
                    ImageIndex = 0
                End If
                ' An index the list does not hold throws inside Images, and the error is
                ' swallowed, so no image is drawn.
                Try
                    G.DrawImage(m_ValueImageList.Images(ImageIndex), 1, 1)
                Catch ex As Exception

                End Try
            End If

            If Not m_Bitmap Is Nothing Then
                ' Right-aligned, and centred above the strip with a 1 px downward offset.
                ValuePosition.X = Me.Width - ImageWidth
                ValuePosition.Y = CInt((Me.Height - m_ProgressBarHeight - m_Bitmap.Height) / 2 + 1)
                G.DrawImage(m_Bitmap, ValuePosition.X, ValuePosition.Y)
            End If

            LineRectangle = New Rectangle(0, Me.Height - m_ProgressBarHeight + 1, Me.Width, m_ProgressBarHeight - 1)
            ' The whole strip is first painted red; only the part between the user limits is
            ' painted over next, so red marks the values outside UserMin..UserMax.
            G.FillRectangle(New SolidBrush(Color.FromArgb(255, 90, 90)), LineRectangle)
            If m_UserMin = -1 Then
                MarkerLbound = 0
            Else
                ' The marker pixel is (Width-1)/(Max-Min)*(UserMin-Min). With Width 101, range
                ' 0..100 and UserMin 20, this gives 20, then 21 after the one-pixel offset.
                MarkerLbound = CInt((Me.Width - 1) / ValDelta() * (m_UserMin - m_Min))
                MarkerLbound = MarkerLbound + 1
            End If
            If m_UserMax = -1 Then
                MarkerUbound = Me.Width

            Else
                ' Same mapping as the lower marker, without its 1 px offset: Width 101, range
                ' 0..100, UserMax 80 gives 100/100*80 = 80.
                MarkerUbound = CInt((Me.Width - 1) / ValDelta() * (m_UserMax - m_Min))
            End If


            LineRectangle = New Rectangle(MarkerLbound, Me.Height - m_ProgressBarHeight + 1, MarkerUbound - MarkerLbound, m_ProgressBarHeight - 1)

            If Not m_ProgressBitmapOff Is Nothing Then
                G.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                Dim MyTexture As New TextureBrush(m_ProgressBitmapOff, Drawing2D.WrapMode.Tile)
                G.FillRectangle(MyTexture, LineRectangle)
            Else
                G.FillRectangle(New SolidBrush(Color.FromArgb(90, 90, 90)), LineRectangle)
            End If

            If m_UserMin = -1 Then
                MarkerLbound = 0
            Else
                ' The fill spans Width-3 pixels to leave a border. It starts at UserMin when one
                ' is set, so the fill only covers the allowed part.
                MarkerLbound = CInt((Me.Width - 1 - 2) / ValDelta() * (m_UserMin - m_Min))
            End If
            ' Width 103, range 0..100 and value 50 give 100/100*50 = 50.
            MarkerUbound = CInt((Me.Width - 1 - 2) / ValDelta() * (PaintValue - m_Min))

            If m_UseAsSlider Then
                ' Slider mode splits the strip into ValDelta+1 cells. Width 103 with range 0..4
                ' gives 20 px cells, so value 2 marks 40..60; while inactive, the full width is
                ' marked.
                MarkerLbound = CInt((Me.Width - 1 - 2) / (ValDelta() + 1) * (PaintValue - m_Min))
                MarkerUbound = CInt((Me.Width - 1 - 2) / (ValDelta() + 1) * (PaintValue - m_Min + 1))
                If Not m_Active Then
                    MarkerLbound = 0
                    MarkerUbound = Me.Width - 1 - 2
                End If
            End If

            ' Nothing is filled when the value sits at the start marker, e.g. value equal to
            ' UserMin.
            If MarkerUbound > MarkerLbound Then


                ' Inset 1 px from the left and top and 2 px shorter, so the dark background shows
                ' as a frame around the fill.
                LineRectangle = New Rectangle(MarkerLbound + 1, Me.Height - m_ProgressBarHeight + 2, MarkerUbound - MarkerLbound + 1, m_ProgressBarHeight - 1 - 2)
                If Not m_ProgressBitmapOn Is Nothing Then
                    G.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                    Dim MyTexture As New TextureBrush(m_ProgressBitmapOn, Drawing2D.WrapMode.TileFlipX)
                    G.FillRectangle(MyTexture, LineRectangle)
                Else
                    G.FillRectangle(New SolidBrush(Color.FromArgb(255, 255, 255)), LineRectangle)
                End If
            End If
            ' While the mouse is over the strip, a frame is drawn with a pen textured by
            ' GetNewTexture. Each TimerBlink tick changes the texture, so the stripes appear to
            ' move.
            If m_MouseOverActive And m_MouseOverProgressbarActive Then
                Using MyTexture As New TextureBrush(GetNewTexture), MyPen As New Pen(MyTexture)
                    LineRectangle = New Rectangle(0, Me.Height - m_ProgressBarHeight + 1, Me.Width - 1, m_ProgressBarHeight - 2 - 1)
                    G.DrawRectangle(MyPen, LineRectangle)
                End Using
            End If


            ' An inactive button, or a switch at Min, gets a faint grey frame. Otherwise it gets a
            ' blue frame and a translucent blue overlay.
            If Not m_Active Or (UseAsBoolean And PaintValue = m_Min) Then
                LineRectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
                G.DrawRectangle(New Pen(Color.FromArgb(100, 150, 150, 150), 1), LineRectangle)
            Else
                LineRectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
                G.DrawRectangle(New Pen(Color.FromArgb(200, 0, 0, 220), 1), LineRectangle)
                If m_TrueColorProgressbar Then
                    LineRectangle = New Rectangle(LineRectangle.X, LineRectangle.Y, LineRectangle.Width, LineRectangle.Height - m_ProgressBarHeight + 2)
                End If
                If Not m_AlwaysInActiveState Then
                    G.FillRectangle(New SolidBrush(Color.FromArgb(112, 150, 150, 255)), LineRectangle)
                    ' Redraws the caption over the overlay in dark grey at the same position, so
                    ' the blue wash does not fade it.
                    G.DrawString(m_ButtonText, m_ButtonFont, New SolidBrush(Color.FromArgb(50, 50, 50)), Position.X, Position.Y)
                End If
            End If

            ' A disabled control gets a grey wash over everything drawn so far.
            If Not Enabled Then
                LineRectangle = New Rectangle(0, 0, Me.Width, Me.Height)
                G.FillRectangle(New SolidBrush(Color.FromArgb(190, 128, 128, 128)), LineRectangle)
            End If
            If Not m_Active Then
                LineRectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
                G.DrawRectangle(New Pen(Color.FromArgb(90, 0, 0, 0), 1), LineRectangle)

            End If
            ' Unsynchronized state draws shadow and highlight lines under an orange 2 px frame,
            ' last, so it sits on top of every other layer.
            If Not m_ComIsSynchronized Then
                LineRectangle = New Rectangle(2, 2, Me.Width - 4, Me.Height - 4)
                G.DrawRectangle(New Pen(Color.FromArgb(90, 0, 0, 0), 1), LineRectangle)
                LineRectangle = New Rectangle(3, 3, Me.Width - 4, Me.Height - 4)
                G.DrawRectangle(New Pen(Color.FromArgb(40, 0, 0, 0), 1), LineRectangle)
                LineRectangle = New Rectangle(-1, -1, Me.Width - 2, Me.Height - 2)
                G.DrawRectangle(New Pen(Color.FromArgb(128, 255, 255, 255), 1), LineRectangle)

                LineRectangle = New Rectangle(1, 1, Me.Width - 2, Me.Height - 2)
                G.DrawRectangle(New Pen(Color.FromArgb(220, 255, 153, 51), 2), LineRectangle)
            End If
        End Using
        ' Drawing into pic.Image does not repaint pic by itself, so pic is invalidated here.
        pic.Invalidate()
    End Sub


    ''' <summary>
    ''' Builds a 4x4 tile with two of its four diagonals set. Consecutive BlinkIndex values share
    ''' one diagonal, so the stripes shift by one pixel per tick: 0 uses x-y mod 4 of 0 and 3, 1
    ''' uses 0 and 1, and so on.
    ''' </summary>
    Private Function GetNewTexture() As Bitmap
        Dim BmpTexture As New Bitmap(4, 4)
        Dim C As Color
        'Fill Texture with Background
        Using G As Graphics = Graphics.FromImage(BmpTexture)
            G.Clear(Color.FromArgb(240, 240, 240))
        End Using
        C = Color.FromArgb(200, 200, 255)
        If BlinkIndex = 0 Or BlinkIndex = 1 Then
            BmpTexture.SetPixel(0, 0, C)
            BmpTexture.SetPixel(1, 1, C)
            BmpTexture.SetPixel(2, 2, C)
            BmpTexture.SetPixel(3, 3, C)
        End If
        If BlinkIndex = 1 Or BlinkIndex = 2 Then
            BmpTexture.SetPixel(1, 0, C)
            BmpTexture.SetPixel(2, 1, C)
            BmpTexture.SetPixel(3, 2, C)
            BmpTexture.SetPixel(0, 3, C)
        End If
        If BlinkIndex = 2 Or BlinkIndex = 3 Then
            BmpTexture.SetPixel(2, 0, C)
            BmpTexture.SetPixel(3, 1, C)
            BmpTexture.SetPixel(0, 2, C)
            BmpTexture.SetPixel(1, 3, C)
        End If
        If BlinkIndex = 3 Or BlinkIndex = 0 Then
            BmpTexture.SetPixel(3, 0, C)
            BmpTexture.SetPixel(0, 1, C)
            BmpTexture.SetPixel(1, 2, C)
            BmpTexture.SetPixel(2, 3, C)
        End If
        ' The returned bitmap stays in use by the texture brush in RefreshButton. The slot keeps
        ' it so that it is disposed when this index comes round again.
        If BlinkBitmap(BlinkIndex) IsNot Nothing Then BlinkBitmap(BlinkIndex).Dispose()
        BlinkBitmap(BlinkIndex) = BmpTexture
        Return BmpTexture
    End Function

    Private Sub pic_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic.MouseClick
        ucButton_MouseClick(sender, e)
    End Sub

    Private Sub pic_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic.MouseEnter
        Debug.WriteLine("m_MouseOverProgressbarActive: " & m_MouseOverProgressbarActive)
        Debug.WriteLine("m_MouseOverActive: " & m_MouseOverActive)
        ' Starts the stripe animation and the hover colour. Focus is taken so that wheel messages,
        ' which WinForms sends to the focused control, reach ucButton_MouseWheel.
        TimerBlink.Enabled = True
        m_MouseOverActive = True
        RefreshButton()
        Me.Focus()
    End Sub


    Private Sub pic_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic.MouseLeave
        ' Stops the stripes and repaints without the hover colour or the strip frame.
        Me.TimerBlink.Enabled = False
        m_MouseOverActive = False
        RefreshButton()
    End Sub

    Private Sub ucButton_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        RefreshButton()
    End Sub

    Private Sub ucButton_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus

    End Sub

    Private Sub ucButton_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus

    End Sub

    Private Sub ucButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Clearing the image makes RefreshButton create one at the new size. The old one is released.
        Dim OldImage As Image = pic.Image
        pic.Image = Nothing
        If OldImage IsNot Nothing Then OldImage.Dispose()
        RefreshButton()
    End Sub

    Private Sub ucButton_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' The wheel only acts while the pointer is over pic, and ranges exactly one wide ignore
        ' it.
        If Not m_MouseOverActive Then Exit Sub
        Dim DoMouseWheelMask As Boolean = Abs(m_Max - m_Min) = 1
        Dim NewStep As Single
        If Not DoMouseWheelMask Then
            ' One notch is 120 units: Delta -240 with StepValue 0.5 from 3 gives 3 + (-2*0.5) = 2.
            ' With wrapping allowed, stepping below Min lands on Max.
            NewStep = CSng(e.Delta / 120)
            NewStep = m_Value + NewStep * m_StepValue
            NewStep = TrimValue(NewStep)
            Me.Value = NewStep
        End If
        If DoMouseWheelMask Then

        End If
    End Sub


    ''' <summary>
    ''' Wired in New rather than with Handles; RaiseMouseDown, added first, runs before it.
    ''' </summary>
    Private Sub pic_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        OldMousePos = e.Location
        ucButton_MouseDown(sender, e)
    End Sub

    Private Sub pic_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic.MouseMove
        Dim MouseOverProgressbar As Boolean
        ' The strip area starts at Height - m_ProgressBarHeight; repaints happen only when the
        ' pointer crosses that line, not on every move.
        If e.Y >= Me.Height - m_ProgressBarHeight Then
            MouseOverProgressbar = True
        Else
            MouseOverProgressbar = False
        End If
        If Not MouseOverProgressbar = m_MouseOverProgressbarActive Then
            m_MouseOverProgressbarActive = MouseOverProgressbar
            RefreshButton()
        End If

        ' A left drag anywhere on pic, not only on the strip, sets the value from the X position.
        If e.Button = MouseButtons.Left Then 'Not mousebutton bug
            If OldMousePos.X > -1 Then
                Dim LeftPos As Single
                'Step adder condition
                LeftPos = (m_Max - m_Min + StepValue) / Me.Width * e.X
                LeftPos += m_Min
                ' Fix truncates toward zero to a whole number of steps counted from zero, not from
                ' Min.
                LeftPos = Fix(LeftPos / StepValue) * StepValue
                LeftPos = TrimValue(LeftPos)
                If Not m_Value = LeftPos Then

                    Me.Value = LeftPos
                    OldMousePos.X = e.X
                End If
            End If
        End If
        ucButton_MouseMove(sender, e)
    End Sub

    ''' <summary>
    ''' Clamps to Min..Max, or with wrapping jumps to the other end: 0..10 turns 11 into 0 and -1
    ''' into 10. The user limits are applied afterwards.
    ''' </summary>
    Private Function TrimValue(ByVal Value As Single) As Single
        If m_AllowScrollThroughtMinMax Then
            If Value < m_Min Then Value = m_Max
            If Value > m_Max Then Value = m_Min
        Else
            If Value < m_Min Then Value = m_Min
            If Value > m_Max Then Value = m_Max
        End If
        ' User limits take effect here only when greater than -1.
        If m_UserMin > -1 Then If Value < m_UserMin Then Value = m_UserMin
        If m_UserMax > -1 Then If Value > m_UserMax Then Value = m_UserMax
        TrimValue = Value

    End Function

    Private Sub pic_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic.MouseUp
        If e.Button = MouseButtons.Left Then
            'Get the correct value
            If e.Y >= Me.Height - m_ProgressBarHeight Then
                ' A release on the strip sets the value at the release point through the same
                ' mapping as a drag.
                pic_MouseMove(sender, e)
            Else
                'Change Active state
                Me.Active = Not Me.Active 'Active
                If Abs(m_Max - m_Min) = 1 Then
                    If m_Active Then
                        Value = m_Max
                    Else
                        Value = m_Min
                    End If
                End If

            End If
        End If

        ' A right click opens the custom strip, or ContextMenuStripOptions, at the click point on
        ' pic.
        If e.Button = MouseButtons.Right Then
            If m_ButtonContextMenuStrip Is Nothing Then
                ContextMenuStripOptions.Show(CType(sender, Control), e.X, e.Y)
            Else
                m_ButtonContextMenuStrip.Show(CType(sender, Control), e.X, e.Y)
            End If
        End If
        ucButton_MouseUp(sender, e)
    End Sub

    Private Sub TimerBlink_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerBlink.Tick
        ' Cycles 0,1,2,3,0 and repaints, which moves the hover stripes on the strip frame.
        BlinkIndex = BlinkIndex + 1
        If BlinkIndex > 3 Then BlinkIndex = 0
        RefreshButton()
    End Sub

    Private Sub ValToolStripMenuItem_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ValToolStripMenuItem.KeyPress
        ' Enter closes the menu; the value has already been applied by the TextChanged handler.
        If e.KeyChar = Chr(13) Then 'Close the context menu if the value changed...
            ContextMenuStripOptions.Hide()
        End If
    End Sub

    Private Sub ValToolStripMenuItem_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ValToolStripMenuItem.Paint
        ' Shows the current value unless the user is typing into the item.
        If Not ContextMenuOnPaintDisabled Then ValToolStripMenuItem.Text = CStr(m_Value)
    End Sub

    ''' <summary>
    ''' Applies typed text as the value at once. Text outside Min..Max or the user limits is ignored
    ''' rather than clamped, and any error is swallowed.
    ''' </summary>
    Private Sub ValToolStripMenuItem_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValToolStripMenuItem.TextChanged
        Dim SStart As Integer
        Dim SLength As Integer
        Dim NewValue As Single
        Dim Str As String
        Try
            ContextMenuOnPaintDisabled = True
            Str = ValToolStripMenuItem.Text
            ' CChar takes only the first character, so "abc" is skipped, while Val parses a
            ' leading number, so "12abc" gives 12.
            If Str = "" OrElse Char.IsLetter(CChar(Str)) Then Exit Sub

            SStart = ValToolStripMenuItem.SelectionStart
            SLength = ValToolStripMenuItem.SelectionLength

            NewValue = CSng(Val(Str))
            If NewValue < Min Then Exit Sub
            If NewValue > Max Then Exit Sub
            If UserMin > -1 Then If NewValue < UserMin Then Exit Sub
            If UserMax > -1 Then If NewValue > UserMax Then Exit Sub

            ' Setting Value repaints and may change the item's state, so the caret and selection
            ' saved above are put back afterwards. An early exit leaves the flag set, which keeps
            ' the typed text on screen.
            Me.Value = NewValue

            'Cursor to its origin position...
            ValToolStripMenuItem.SelectionStart = SStart
            ValToolStripMenuItem.SelectionLength = SLength
            ContextMenuOnPaintDisabled = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ResetToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResetToolStripMenuItem.Click
        ' Goes through SetValue, so the default is trimmed again and BeforeValueChanged can cancel
        ' it.
        Me.Value = m_DefaultValue
    End Sub

    Private Sub MaxToolStripMenuItem_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MaxToolStripMenuItem.KeyPress
        If e.KeyChar = Chr(13) Then 'Close the context menu if the value changed...
            ContextMenuStripOptions.Hide()
        End If
    End Sub

    Private Sub MaxToolStripMenuItem_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MaxToolStripMenuItem.Paint
        ' Shows the current limit, -1 meaning none.
        MaxToolStripMenuItem.Text = CStr(m_UserMax)
    End Sub

    Private Sub MaxToolStripMenuItem_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaxToolStripMenuItem.TextChanged
        Dim MyText As String = MaxToolStripMenuItem.Text
        ' "-0" is read as -1, which clears the limit. Other text goes through Val, and the UserMax
        ' setter clamps it into Min..Max.
        If MyText = "-0" Then MyText = "-1"

        If MyText = "" OrElse Char.IsLetter(CChar(MyText)) Then Exit Sub
        Me.UserMax = CSng(Val(MyText))
    End Sub

    Private Sub MinToolStripMenuItem_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinToolStripMenuItem.KeyPress
        If e.KeyChar = Chr(13) Then 'Close the context menu if the value changed...
            ContextMenuStripOptions.Hide()
        End If
    End Sub

    Private Sub MinToolStripMenuItem_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MinToolStripMenuItem.Paint
        ' Shows the current lower limit, -1 meaning none.
        MinToolStripMenuItem.Text = CStr(m_UserMin)
    End Sub

    Private Sub MinToolStripMenuItem_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinToolStripMenuItem.TextChanged
        Dim MyText As String = MinToolStripMenuItem.Text
        ' Same handling as the upper limit: "-0" clears it, and the UserMin setter clamps other
        ' values.
        If MyText = "-0" Then MyText = "-1"

        If MyText = "" OrElse Char.IsLetter(CChar(MyText)) Then Exit Sub
        Me.UserMin = CSng(Val(MyText))
    End Sub

    Private Sub OnContextMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim Item As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        ' Label items carry their Integer index, so IsNumeric short-circuits the test; only the
        ' EDIT item has the string tag and reaches the Else branch.
        If IsNumeric(Item.Tag) OrElse Not Item.Tag = "EDIT" Then

            ' Index plus Min gives the value: with Min 1, the third label (Tag 2) sets Value 3,
            ' then activates the button.
            Value = CInt(Val(Item.Tag)) + m_Min
            Active = True
        Else

            ' The EDIT item exists only after m_CanEditValues is armed, so this toggle always
            ' takes effect. The setter rebuilds the menu as text boxes or plain items.
            EditableValues = Not EditableValues
            If Not EditableValues Then RaiseEvent EditEnd()

            If EditableValues Then RaiseEvent EditStart()
        End If
    End Sub


    Private Sub OnContextMenuTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim Item As ToolStripTextBox = DirectCast(sender, ToolStripTextBox)
        If IsNumeric(Item.Tag) OrElse Not Item.Tag = "EDIT" Then

            Try
                ' The tag is the label index set by CreateContextMenu. The edited text goes
                ' straight into m_ValueArray, without a repaint or a new width measurement.
                Dim Index As Integer = CInt(Val(Item.Tag))

                m_ValueArray(Index) = Item.Text
            Catch ex As Exception

            End Try

        Else

            EditableValues = Not EditableValues
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the menu from m_ValueArray; with no labels it returns and leaves the current items
    ''' untouched.
    ''' </summary>
    Private Sub CreateContextMenu()
        If m_ValueArray Is Nothing Then Return

        Dim MenuItem As ToolStripMenuItem
        Dim MenuText As ToolStripTextBox
        ContextMenuStripOptions.Items.Clear()

        ' Each label becomes a clickable item, or an editable text box while editing is on, tagged
        ' with its index so the handlers can map it back to a value.
        For N As Integer = 0 To m_ValueArray.Count - 1
            Dim ItemText As String = m_ValueArray(N)
            If Not m_EditableValues Then
                MenuItem = New ToolStripMenuItem(ItemText)
                MenuItem.Tag = N
                AddHandler MenuItem.Click, AddressOf OnContextMenuClick
                ContextMenuStripOptions.Items.Add(MenuItem)
            Else
                MenuText = New ToolStripTextBox(ItemText)
                MenuText.Tag = N
                MenuText.Text = ItemText 'ToolStripTextBox don't fill their Text property with 'ItemText'
                AddHandler MenuText.TextChanged, AddressOf OnContextMenuTextChanged
                ContextMenuStripOptions.Items.Add(MenuText)
            End If

        Next

        ' The EDIT item is appended once editing has been armed, and it is checked while editing
        ' is on.
        If m_CanEditValues Then
            MenuItem = New ToolStripMenuItem("EDIT")
            MenuItem.Tag = "EDIT"
            If m_EditableValues Then MenuItem.Checked = True
            AddHandler MenuItem.Click, AddressOf OnContextMenuClick
            ContextMenuStripOptions.Items.Add(MenuItem)
        End If

        ' Assigning through the property also makes ContextMenuStripOptions the control's base
        ' ContextMenuStrip.
        If m_ButtonContextMenuStrip Is Nothing Then
            ButtonContextMenuStrip = ContextMenuStripOptions
        End If
    End Sub
#End Region
    ''' <summary>
    ''' A stream equal to the last one passed is ignored, so the same sound plays again only after
    ''' another stream has been queued in between.
    ''' </summary>
    Sub PlayWave(ByVal Obj As UnmanagedMemoryStream)
        If Not OldWaveObject Is Nothing Then
            If OldWaveObject.Equals(Obj) Then Exit Sub
        End If
        OldWaveObject = Obj
        TimerAudio.Enabled = True
    End Sub
    Private Sub TimerAudio_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerAudio.Tick
        ' Runs once per PlayWave: it stops any playing sound, then starts the queued stream, and
        ' SoundPlayer.Play returns without waiting for it to finish.
        TimerAudio.Enabled = False
        WavePlayer.Stop()
        Thread.Sleep(0)
        WavePlayer.Stream = OldWaveObject
        WavePlayer.Play()
    End Sub

    Private Sub ContextMenuStripOptions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenuStripOptions.LostFocus

    End Sub

    Private Sub ucButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

    End Sub

    Private Sub ucButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

    End Sub

    Private Sub ucButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

    End Sub

    Private Sub ucButton_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick

    End Sub

    Private Sub ucButton_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

    End Sub

    Private Sub pic_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic.MouseDoubleClick
        ucButton_MouseDoubleClick(sender, e)
    End Sub


#Region "ControlMappings"
    'Control SimpleControlwithKeyEvents
    Public Shadows Event Enter As EventHandler
    Public Shadows Event Leave As EventHandler
    Public Shadows Event GotFocus As EventHandler
    Public Shadows Event LostFocus As EventHandler
    Public Shadows Event MouseEnter As EventHandler
    Public Shadows Event MouseHover As EventHandler
    Public Shadows Event MouseDown As MouseEventHandler
    Public Shadows Event Click As EventHandler
    Public Shadows Event MouseUp As MouseEventHandler
    Public Shadows Event DoubleClick As EventHandler
    Public Shadows Event MouseWheel As MouseEventHandler
    Public Shadows Event MouseMove As MouseEventHandler
    Public Shadows Event MouseLeave As EventHandler
    Public Shadows Event KeyDown As Windows.Forms.KeyEventHandler
    Public Shadows Event KeyPress As KeyPressEventHandler
    Public Shadows Event KeyUp As Windows.Forms.KeyEventHandler
    'Events from Interface IOleDropTarget Explicit Interface Members
    Public Shadows Event DragDrop As DragEventHandler
    Public Shadows Event DragEnter As DragEventHandler
    Public Shadows Event DragLeave As EventHandler
    Public Shadows Event DragOver As DragEventHandler
    'Events from Interface IOleDropSource Explicit Interface Members
    Public Shadows Event GiveFeedback As GiveFeedbackEventHandler
    Public Shadows Event Validating As CancelEventHandler
    Public Shadows Event Validated As EventHandler

    ''' <summary>
    ''' Called from New for pic, so that input and drag events on pic reach this control's
    ''' subscribers with sender Me.
    ''' </summary>
    Private Sub MapControlEvents(ByVal C As Control)
        AddHandler C.Enter, AddressOf RaiseEnter
        AddHandler C.Leave, AddressOf RaiseLeave
        AddHandler C.GotFocus, AddressOf RaiseGotFocus
        AddHandler C.LostFocus, AddressOf RaiseLostFocus
        AddHandler C.MouseEnter, AddressOf RaiseMouseEnter
        AddHandler C.MouseHover, AddressOf RaiseMouseHover
        AddHandler C.MouseDown, AddressOf RaiseMouseDown
        AddHandler C.Click, AddressOf RaiseClick
        AddHandler C.MouseUp, AddressOf RaiseMouseUp
        AddHandler C.DoubleClick, AddressOf RaiseDoubleClick
        AddHandler C.MouseWheel, AddressOf RaiseMouseWheel
        AddHandler C.MouseMove, AddressOf RaiseMouseMove
        AddHandler C.MouseLeave, AddressOf RaiseMouseLeave
        AddHandler C.KeyDown, AddressOf RaiseKeyDown
        AddHandler C.KeyPress, AddressOf RaiseKeyPress
        AddHandler C.KeyUp, AddressOf RaiseKeyUp
        AddHandler C.DragDrop, AddressOf RaiseDragDrop
        AddHandler C.DragEnter, AddressOf RaiseDragEnter
        AddHandler C.DragLeave, AddressOf RaiseDragLeave
        AddHandler C.DragOver, AddressOf RaiseDragOver
        AddHandler C.GiveFeedback, AddressOf RaiseGiveFeedback
        AddHandler C.Validating, AddressOf RaiseValidating
        AddHandler C.Validated, AddressOf RaiseValidated
    End Sub

    ''' <summary>
    ''' Removes exactly the handlers that MapControlEvents adds.
    ''' </summary>
    Private Sub UnmapControlEvents(ByVal C As Control)
        RemoveHandler C.Enter, AddressOf RaiseEnter
        RemoveHandler C.Leave, AddressOf RaiseLeave
        RemoveHandler C.GotFocus, AddressOf RaiseGotFocus
        RemoveHandler C.LostFocus, AddressOf RaiseLostFocus
        RemoveHandler C.MouseEnter, AddressOf RaiseMouseEnter
        RemoveHandler C.MouseHover, AddressOf RaiseMouseHover
        RemoveHandler C.MouseDown, AddressOf RaiseMouseDown
        RemoveHandler C.Click, AddressOf RaiseClick
        RemoveHandler C.MouseUp, AddressOf RaiseMouseUp
        RemoveHandler C.DoubleClick, AddressOf RaiseDoubleClick
        RemoveHandler C.MouseWheel, AddressOf RaiseMouseWheel
        RemoveHandler C.MouseMove, AddressOf RaiseMouseMove
        RemoveHandler C.MouseLeave, AddressOf RaiseMouseLeave
        RemoveHandler C.KeyDown, AddressOf RaiseKeyDown
        RemoveHandler C.KeyPress, AddressOf RaiseKeyPress
        RemoveHandler C.KeyUp, AddressOf RaiseKeyUp
        RemoveHandler C.DragDrop, AddressOf RaiseDragDrop
        RemoveHandler C.DragEnter, AddressOf RaiseDragEnter
        RemoveHandler C.DragLeave, AddressOf RaiseDragLeave
        RemoveHandler C.DragOver, AddressOf RaiseDragOver
        RemoveHandler C.GiveFeedback, AddressOf RaiseGiveFeedback
        RemoveHandler C.Validating, AddressOf RaiseValidating
        RemoveHandler C.Validated, AddressOf RaiseValidated
    End Sub

    Private Sub RaiseEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Enter(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Leave(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent GotFocus(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent LostFocus(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent MouseEnter(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseMouseHover(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent MouseHover(Me, EventArgs.Empty)
    End Sub


    ''' <summary>
    ''' Coordinates are not copied from e; they are the cursor position at handling time, converted
    ''' to this control's client coordinates.
    ''' </summary>
    Private Sub RaiseMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim NewPoint As Point = MyBase.PointToClient(Control.MousePosition)
        Dim NewE As New MouseEventArgs(e.Button, e.Clicks, NewPoint.X, NewPoint.Y, e.Delta)
        RaiseEvent MouseDown(Me, NewE)
    End Sub

    Private Sub RaiseClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Click(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim NewPoint As Point = MyBase.PointToClient(Control.MousePosition)
        Dim NewE As New MouseEventArgs(e.Button, e.Clicks, NewPoint.X, NewPoint.Y, e.Delta)
        RaiseEvent MouseUp(Me, NewE)
    End Sub

    Private Sub RaiseDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent DoubleClick(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim NewPoint As Point = MyBase.PointToClient(Control.MousePosition)
        Dim NewE As New MouseEventArgs(e.Button, e.Clicks, NewPoint.X, NewPoint.Y, e.Delta)
        RaiseEvent MouseWheel(Me, NewE)
    End Sub

    Private Sub RaiseMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim NewPoint As Point = MyBase.PointToClient(Control.MousePosition)
        Dim NewE As New MouseEventArgs(e.Button, e.Clicks, NewPoint.X, NewPoint.Y, e.Delta)
        RaiseEvent MouseMove(Me, NewE)
    End Sub

    Private Sub RaiseMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent MouseLeave(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' The same args object is passed on, so Handled set by a subscriber reaches the original
        ' event on pic.
        RaiseEvent KeyDown(Me, e)
    End Sub

    Private Sub RaiseKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        RaiseEvent KeyPress(Me, e)
    End Sub

    Private Sub RaiseKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        RaiseEvent KeyUp(Me, e)
    End Sub

    Private Sub RaiseDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        ' The drop point is rebuilt from the current cursor position in this control's client
        ' coordinates, like the mouse events.
        Dim NewPoint As Point = MyBase.PointToClient(Control.MousePosition)
        Dim NewE As New DragEventArgs(e.Data, e.KeyState, NewPoint.X, NewPoint.Y, e.AllowedEffect, e.Effect)
        RaiseEvent DragDrop(Me, NewE)
    End Sub

    Private Sub RaiseDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim NewPoint As Point = MyBase.PointToClient(Control.MousePosition)
        Dim NewE As New DragEventArgs(e.Data, e.KeyState, NewPoint.X, NewPoint.Y, e.AllowedEffect, e.Effect)
        RaiseEvent DragEnter(Me, NewE)
    End Sub

    Private Sub RaiseDragLeave(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent DragLeave(Me, EventArgs.Empty)
    End Sub

    Private Sub RaiseDragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim NewPoint As Point = MyBase.PointToClient(Control.MousePosition)
        Dim NewE As New DragEventArgs(e.Data, e.KeyState, NewPoint.X, NewPoint.Y, e.AllowedEffect, e.Effect)
        RaiseEvent DragOver(Me, NewE)
    End Sub

    Private Sub RaiseGiveFeedback(ByVal sender As Object, ByVal e As GiveFeedbackEventArgs)
        RaiseEvent GiveFeedback(Me, e)
    End Sub

    Private Sub RaiseValidating(ByVal sender As Object, ByVal e As CancelEventArgs)
        ' Passing the same args lets a subscriber's Cancel act on the original validation.
        RaiseEvent Validating(Me, e)
    End Sub

    Private Sub RaiseValidated(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Validated(Me, e)
    End Sub
#End Region

    ''' <summary>
    ''' Moves the painted value one step toward m_Value per tick. The Finally repaint also runs on
    ''' the tick that stops the timer, and that paint shows the exact m_Value.
    ''' </summary>
    Private Sub TimerSmooth_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSmooth.Tick

        Try
            Dim Dif As Single
            Dim Steps As Single
            ' Long ranges move in twentieths of the range. A range of 100 with step 1 gives 100 >
            ' 20, so 5 per tick; from 0 to 12 that paints 5, then 10, then stops and paints 12.
            If ValDelta() / m_StepValue > 20 Then
                Steps = ValDelta() / 20
            Else
                Steps = m_StepValue
            End If
            Dif = CSng(Val(TimerSmooth.Tag))
            If Dif < m_Value Then
                Dif = Dif + Steps
            ElseIf Dif > m_Value Then
                Dif = Dif - Steps
            End If
            ' The animation stops once the painted value is within one step of the target.
            If Abs(m_Value - Dif) <= Steps Then TimerSmooth.Enabled = False

            TimerSmooth.Tag = Dif
        Catch ex As Exception

            ' Any error stops the animation, so RefreshButton falls back to painting m_Value.
            TimerSmooth.Enabled = False

        Finally

            RefreshButton()

        End Try
    End Sub
#Region " DLLConstruction helpers "
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Maps pic's events before the extra MouseDown handler is added, so the re-raised
        ' MouseDown runs first; the 5 ms interval sets the pace of the value animation.
        MapControlEvents(pic)
        TimerSmooth.Interval = 5
        ' Add any initialization after the InitializeComponent() call.
        AddHandler pic.MouseDown, AddressOf pic_MouseDown
    End Sub
#End Region
End Class
