Public Class gameMain

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
    Const brickWidth = 75
    Const brickHeight = 23
    Const brickRows = 5
    Const brickColumns = 5

    ''' <summary>
    ''' VB bounds are inclusive, so every loop runs 0 To 5.
    ''' </summary>
    Private brickArray(brickRows, brickColumns) As Rectangle 'Create size 6 x 6 array
    Private isBrickEnabled(brickRows, brickColumns) As Boolean

    Private gamePaddle As Rectangle = New Rectangle(300, 434, 72, 10) 'Initial @ center of screen
    Private gameBall As Rectangle = New Rectangle(gamePaddle.X + gamePaddle.Width / 2 - 8, 416, 16, 16) 'Ball initialized to Center of gamePaddle

    'Ball stuffs
    Private isBallGlued As Boolean = True
    Private speed As Single = 8
    ''' <summary>
    ''' The angle is 8 radians, giving xVel ≈ -1.16 and yVel ≈ 7.91. Positive Y points down, so a
    ''' released ball first drops onto the paddle and bounces up from there.
    ''' </summary>
    Private xVel As Single = Math.Cos(speed) * speed
    Private yVel As Single = Math.Sin(speed) * speed

    'Load all bricks so that they are not null
    Private Sub gameMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Places bricks according to Array
        loadBricks()
        Cursor.Hide()

    End Sub

    'Paint the form ONLY in this method... Not the other async subs, etc.
    Private Sub gameMain_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint

        'Constantly update the bricks
        For i = 0 To brickRows
            For j = 0 To brickColumns
                If isBrickEnabled(i, j) Then
                    e.Graphics.FillRectangle(Brushes.GreenYellow, brickArray(i, j))
                End If
            Next
        Next

        'Only update if the game is not complete
        If getBrickCount() <> 0 Then
            e.Graphics.FillRectangle(Brushes.Red, gameBall)
            e.Graphics.FillRectangle(Brushes.Cyan, gamePaddle)
        End If
    End Sub

    Private Sub tmrGame_Tick(sender As Object, e As EventArgs) Handles tmrGame.Tick

        If Not isBallGlued Then
            ' Point takes whole pixels, so each step rounds the Single sum: an xVel of -1.16 moves
            ' the ball 1 px per tick.
            gameBall.Location = New Point(gameBall.X + xVel, gameBall.Y + yVel)
        End If

        'There are 4 screen boundaries: Top, Bottom, Left and Right.

        'Top boundary => Think rubber band
        If gameBall.Location.Y < 0 Then
            gameBall.Location = New Point(gameBall.Location.X, 0)
            yVel = -yVel 'Reverse motion of ball (from top)
        End If

        'Bottom screen => Reset by gluing gameBall to gamePaddle
        If gameBall.Location.Y - gameBall.Height > Me.Height Then
            isBallGlued = True 'Glued to paddle
            gameBall.Location = New Point(gamePaddle.X + gamePaddle.Width / 2 - gameBall.Width / 2, 416) 'Ball back on paddle
        End If

        'Left boundary
        If gameBall.Location.X < 0 Then
            gameBall.Location = New Point(0, gameBall.Location.Y)
            xVel = -xVel
        End If

        'Right boundary
        If gameBall.Location.X + gameBall.Width > Me.ClientSize.Width Then
            gameBall.Location = New Point(Me.ClientSize.Width - gameBall.Width, gameBall.Location.Y)
            xVel = -xVel
        End If

        'Check collision between ball and paddle
        If gameBall.IntersectsWith(gamePaddle) Then
            ' Lifting the ball above the paddle stops it intersecting again on the next tick,
            ' which would flip yVel back.
            gameBall.Location = New Point(gameBall.X, gamePaddle.Y - gameBall.Height)
            If gameBall.Location.X + gameBall.Width / 2 < gamePaddle.Location.X + gamePaddle.Width / 2 Then
                xVel = -Math.Abs(xVel) 'Hitting the left side?
            Else
                xVel = Math.Abs(xVel) 'Hitting the right side?
            End If

            'Reverse direction
            yVel = -yVel

            ' Each paddle hit adds 0.2 to the size of both components, e.g. 7.91 to 8.11. A zero
            ' component stays zero.
            xVel += 0.2 * Math.Sign(xVel)
            yVel += 0.2 * Math.Sign(yVel)
        End If

        'Test if ball intersects bricks
        For i = 0 To brickRows
            For j = 0 To brickColumns
                If isBrickEnabled(i, j) Then
                    If gameBall.IntersectsWith(brickArray(i, j)) Then
                        isBrickEnabled(i, j) = False 'Kill Brick
                        ' Every brick touched in one tick flips a component, so hitting two bricks
                        ' at once can cancel the bounce.
                        If (gameBall.X + 10 < brickArray(i, j).X Or gameBall.X > brickArray(i, j).X + brickArray(i, j).Width) Then
                            xVel = -xVel
                        Else
                            yVel = -yVel
                        End If
                    End If
                End If
            Next
        Next
        Me.Refresh() 'Trigger the update function

        'Check if all bricks are destroyed
        If getBrickCount() = 0 Then
            tmrGame.Stop()
            Cursor.Show()
            Me.BackgroundImage = My.Resources.backgroundBO
            ' Sleep blocks the message loop, so this repaint is what puts the finish picture on
            ' screen for the four seconds.
            Me.Refresh()
            Threading.Thread.Sleep(4000)
            Me.Close()
        End If
    End Sub
    Public Sub loadBricks()
        ' Columns start at x 75, 160 … 500 (85 px pitch); rows at y 100, 133 … 265.
        Dim brickX As Integer = brickWidth
        Dim brickY As Integer = 100
        For i = 0 To brickRows
            For j = 0 To brickColumns
                brickArray(i, j) = New Rectangle(brickX, brickY, brickWidth, brickHeight)
                brickX += brickWidth + 10
                isBrickEnabled(i, j) = True
            Next
            brickY += brickHeight + 10
            brickX = brickWidth
        Next
    End Sub
    Public Function getBrickCount() As Integer
        Dim count As Integer = 0
        For Each elem In isBrickEnabled
            If elem Then
                count += 1
            End If
        Next
        Return count
    End Function

    Private Sub gameMain_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        'Update the paddle Location based on MouseMove Location
        If e.X > 0 And e.X < Me.ClientSize.Width - 72 Then
            gamePaddle.Location = New Point(e.X, gamePaddle.Y)
        End If

        If isBallGlued Then
            ' At 416 the ball's bottom sits at 432, 2 px above the paddle top at 434.
            gameBall.Location = New Point(gamePaddle.X + gamePaddle.Width / 2 - gameBall.Width / 2, 416) 'Ball back on paddle
        End If
    End Sub

    Private Sub gameMain_MouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick
        'Click event for LMB release mechanism
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If isBallGlued Then
                isBallGlued = False
            End If
        End If
    End Sub

    Private Sub gameMain_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        'Press escape to exit
        If e.KeyCode = Keys.Escape Then Me.Close()

        'Pause game
        If e.KeyCode = Keys.P Then
            If (tmrGame.Enabled = True) Then
                tmrGame.Stop()
            Else
                tmrGame.Start()
            End If
        End If
    End Sub

    Private Sub gameMain_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Cursor.Show()
    End Sub
End Class
