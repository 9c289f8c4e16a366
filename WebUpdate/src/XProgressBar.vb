<ComponentModel.DefaultProperty("Value")> _
Public Class XProgressBar

#Region "MinimumProperty"
    '// Private variable to hold the value.
    Private _Minimum As Integer = 0

    '// Declare the property.
    <ComponentModel.DefaultValue(0)> _
    <System.ComponentModel.Description("Die untere Begrenzung des ProgressBar-Breichs")> _
     Public Property Minimum() As Integer
        Get
            Return Me._Minimum
        End Get

        Set(ByVal Value As Integer)
            If Value < 0 Then
                Me._Minimum = 0
            Else
                Me._Minimum = Value
            End If

            If Me._Value < Me._Minimum Then
                Me._Value = Me._Minimum
            End If

            Invalidate()
        End Set
    End Property
#End Region

#Region "MaximumProperty"
    '// Private variable to hold the value.
    Private _Maximum As Integer = 100

    '// Declare the property.
    <ComponentModel.DefaultValue(100)> _
    <System.ComponentModel.Description("Die obere Begrenzung des ProgressBar-Breichs")> _
     Public Property Maximum() As Integer
        Get
            Return Me._Maximum
        End Get

        Set(ByVal Value As Integer)
            If Value < Me._Minimum Then
                Me._Minimum = Value
            End If

            Me._Maximum = Value

            If Me._Value > Me._Maximum Then
                Me._Value = Me._Maximum
            End If

            Invalidate()
        End Set
    End Property
#End Region

#Region "ValueProperty"
    Private _Value As Integer = 0

    <System.ComponentModel.Description("Ruft die aktuelle Größe des Bereichssteuerelements ab oder legt diesen Wert fest.")> _
     <ComponentModel.DefaultValue(0)> _
    Public Property Value() As Integer
        Get
            Return Me._Value
        End Get

        Set(ByVal Value As Integer)
            Dim OldValue As Integer = Me._Value
            '// Get the current text before the value changes.
            Dim CurrText As String = Me.GetText()

            '// Make sure that the value does not stray outside the valid range.
            If Value < Me._Minimum Then
                Me._Value = Me._Minimum
            ElseIf Value > Me._Maximum Then
                Me._Value = Me._Maximum
            Else
                Me._Value = Value
            End If

            '// Invalidate the control to get a repaint.
            Dim NewValueRect As Rectangle = Me.ClientRectangle
            Dim OldValueRect As Rectangle = Me.ClientRectangle

            '// Calculate the percentage of the current value; an empty range counts as 0 %.
            Dim Percent As Single = CSng(Me._Value - Me._Minimum) / CSng(Math.Max(Me._Maximum - Me._Minimum, 1))
            '// Calculate the size to fill into the progress bar.
            NewValueRect.Width = CInt(NewValueRect.Width * Percent)
            '// Calculate the percentage of the old value.
            Percent = CSng(OldValue - Me._Minimum) / CSng(Math.Max(Me._Maximum - Me._Minimum, 1))
            '// Calculate the size to fill into the progress bar.
            OldValueRect.Width = CInt(OldValueRect.Width * Percent)

            Dim Update As Rectangle
            If NewValueRect.Width > OldValueRect.Width Then
                '// The value increased; so we have to redraw the new piece.
                Update = New Rectangle(OldValueRect.Size.Width, 0, _
                        NewValueRect.Width - OldValueRect.Width, Me.Height)
            Else
                '// The value went down; so we have to redraw the piece
                '// that is now missing.
                Update = New Rectangle(NewValueRect.Size.Width, 0, _
                        OldValueRect.Width - NewValueRect.Width, Me.Height)
            End If
            Invalidate(Update)

            '// Measure the old and the new text; the wider one covers both.
            Dim CurrSize As SizeF = Me.MeasureString(CurrText)
            Dim NewTextSize As SizeF = Me.MeasureString(Me.GetText())
            CurrSize = New SizeF(Math.Max(CurrSize.Width, NewTextSize.Width), Math.Max(CurrSize.Height, NewTextSize.Height))

            '// Then, invalidate the rectangle of the text so 
            '// it gets redrawn.
            Dim NewLoc As New Point( _
                        CInt((Me.Width - CurrSize.Width) / 2), _
                        CInt((Me.Height - CurrSize.Height) / 2))
            Dim NewSize As New Size( _
                        CInt(CurrSize.Width), _
                        CInt(CurrSize.Height))
            Dim AreaToUpdate As New Rectangle(NewLoc, NewSize)

            Invalidate(AreaToUpdate)
        End Set
    End Property
#End Region

#Region "PrefixProperty"
    Private _Prefix As String = ""
    'Wert, der vor dem Prozentwert angezeigt wird. 
    <ComponentModel.DefaultValue("")> _
      <System.ComponentModel.Description("Präfix des angezeigten Wertes")> _
    Public Property Prefix() As String
        Get
            Return Me._Prefix
        End Get

        Set(ByVal Value As String)
            Me._Prefix = Value
            Invalidate()
        End Set
    End Property
#End Region

#Region "SuffixProperty"
    Private _Suffix As String = ""
    'Wert, der nach dem Prozentwert angezeigt wird. 
    <System.ComponentModel.Description("Suffix des angezeigten Wertes")> _
    <ComponentModel.DefaultValue("")> _
       Public Property Suffix() As String
        Get
            Return Me._Suffix
        End Get

        Set(ByVal Value As String)
            Me._Suffix = Value
            Invalidate()
        End Set
    End Property
#End Region

#Region "CaptionProperty"
    Private _Caption As String = ""
    'Wenn angegeben, wird dieser Text angezogen anstatt des prozentuales Fortschritt. 
    <ComponentModel.DefaultValue("")> _
    <System.ComponentModel.Description("Ein Text der anstatt eines Wertes angezeigt wird.")> _
     Public Property Caption() As String
        Get
            Return Me._Caption
        End Get

        Set(ByVal Value As String)
            Me._Caption = Value
            Invalidate()
        End Set
    End Property
#End Region

#Region "ShowPercentageProperty"
    '// Private variable to hold the value.
    Private _ShowPercentage As Boolean = True

    '// Declare the property.
    <System.ComponentModel.Description("Zeigt den prozentualen Fortschritt des Balkens")> _
    <ComponentModel.DefaultValue(True)> _
    Public Property ShowPercentage() As Boolean
        Get
            Return Me._ShowPercentage
        End Get

        Set(ByVal Value As Boolean)
            Me._ShowPercentage = Value
            If Value = True Then
                Me._ShowValue = False
            End If
            Invalidate()
        End Set
    End Property
#End Region

#Region "ShowValueProperty"
    Private _ShowValue As Boolean = False
    'Zeigt den aktuellen Wert an. 
    <System.ComponentModel.Description("Zeigt den aktuellen Wert des Balkens")> _
          <ComponentModel.DefaultValue(False)> _
        Public Property ShowValue() As Boolean
        Get
            Return Me._ShowValue
        End Get

        Set(ByVal Value As Boolean)
            Me._ShowValue = Value
            If Value = True Then
                Me._ShowPercentage = False
            End If

            Invalidate()
        End Set
    End Property
#End Region

#Region "ProgressBarColor"
    Private _ProgressBarColor As Color = Color.FromArgb(0, 192, 0)
    <System.ComponentModel.Description("Ruft die Farbe ab, in der der Fortschrittsbalken dargestellt wird, oder legt diese fest.")> _
      <ComponentModel.DefaultValue(GetType(Color), "0, 192, 0")> _
  Public Property ProgressBarColor() As Color
        Get
            Return Me._ProgressBarColor
        End Get

        Set(ByVal Value As Color)
            Me._ProgressBarColor = Value
            Invalidate()
        End Set
    End Property
#End Region

    Public Sub New()
        Me.Size = New Size(120, 23)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Invalidate()
    End Sub


    '// Handle OnPaint so we can display a custom UI.
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics

        Dim Brush As New SolidBrush(Me._ProgressBarColor)

        '// First, draw the bar; an empty range counts as 0 %.
        Dim Percent As Single = CSng(Me._Value - Me._Minimum) / CSng(Math.Max(Me._Maximum - Me._Minimum, 1))
        '// Calculate the size to fill into the progress bar.
        Dim NewValueRect As Rectangle = Me.ClientRectangle
        NewValueRect.Width = CInt(NewValueRect.Width * Percent)
        '// Fill in the bar.
        g.FillRectangle(Brush, NewValueRect)

        '// Third, draw a 3D type of border to the control.
        If Me.BorderStyle = BorderStyle.Fixed3D Then
                Draw3DBorder(g)
        ElseIf Me.BorderStyle = BorderStyle.FixedSingle Then
                DrawSingleBorder(g)
        End If

        '// Last, draw the string in the center of the control.
        DrawString(g)

        Brush.Dispose()
    End Sub

#Region "Methods"

    Public Function GetText() As String
        If (Me._ShowPercentage And Not Me._ShowValue) Then
            Return Me._Prefix & CInt(Me.GetPercentage()).ToString() & "%" & Me._Suffix
        ElseIf Me._ShowValue Then
            Return Me._Prefix & Me._Value.ToString() & Me._Suffix
        Else
            If Not Me._Caption = "" Then
                Return Me._Caption
            Else
                Return ""
            End If
        End If
    End Function

    Public Function GetPercentage() As Single
        Return CSng(CDbl(Me._Value - Me._Minimum) / CDbl(Math.Max(Me._Maximum - Me._Minimum, 1)) * 100)
    End Function

    Private Sub Draw3DBorder(ByVal g As Graphics)
        Dim PenWidth As Integer = CInt(Pens.White.Width)
        g.DrawLine(Pens.DarkGray, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top), _
                New Point(Me.ClientRectangle.Width - PenWidth, Me.ClientRectangle.Top))
        g.DrawLine(Pens.DarkGray, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top), _
              New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height - PenWidth))
        g.DrawLine(Pens.White, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height - PenWidth), _
              New Point(Me.ClientRectangle.Width - PenWidth, Me.ClientRectangle.Height - PenWidth))
        g.DrawLine(Pens.White, _
              New Point(Me.ClientRectangle.Width - PenWidth, Me.ClientRectangle.Top), _
              New Point(Me.ClientRectangle.Width - PenWidth, Me.ClientRectangle.Height - PenWidth))

    End Sub

    Private Sub DrawSingleBorder(ByVal g As Graphics)
        Dim Pen As New Pen(Brushes.Black, 0.25)
        Dim PenWidth As Integer = CInt(Pen.Width)
        Pen.Dispose()
        g.DrawLine(Pens.Black, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top), _
                New Point(Me.ClientRectangle.Width - PenWidth, Me.ClientRectangle.Top))
        g.DrawLine(Pens.Black, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top), _
              New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height - PenWidth))
        g.DrawLine(Pens.Black, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height - PenWidth), _
              New Point(Me.ClientRectangle.Width - PenWidth, Me.ClientRectangle.Height - PenWidth))
        g.DrawLine(Pens.Black, _
              New Point(Me.ClientRectangle.Width - PenWidth, Me.ClientRectangle.Top), _
              New Point(Me.ClientRectangle.Width - PenWidth, Me.ClientRectangle.Height - PenWidth))

    End Sub

    Private Sub DrawString(ByVal g As Graphics)
        '// Measure the size of the string.
        Dim CurrSize As SizeF = Me.MeasureString(Me.GetText())

        '// Draw the text.
        Dim TextBrush As New SolidBrush(Me.ForeColor)
        g.DrawString(Me.GetText(), Me.Font, _
            TextBrush, (Me.Width - CurrSize.Width) / 2, (Me.Height - CurrSize.Height) / 2)
        TextBrush.Dispose()
    End Sub

    Private Function MeasureString(ByVal text As String) As SizeF
        '// Create a graphics so we can measure the string.
        Dim b As New Bitmap(1, 1)
        Dim g As Graphics = Graphics.FromImage(b)

        '// Measure the size of the string.
        MeasureString = g.MeasureString(text, Me.Font)
        g.Dispose()
        b.Dispose()
    End Function

#End Region

End Class
