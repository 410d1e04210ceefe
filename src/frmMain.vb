Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' The first frmMain built while DefInstance is creating one, or the first built for the
	''' start-up form, becomes the shared default instance.
	''' </summary>
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	Private Shared m_vb6FormDefInstance As frmMain
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' A new form is made when none exists or the old one was disposed. The flag makes the
	''' constructor store the form it builds.
	''' </summary>
	Public Shared Property DefInstance() As frmMain
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmMain
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmMain)
			m_vb6FormDefInstance = Value
		End Set
	End Property
	
	Private fMouseDown_X As Single
	Private fMouseDown_Y As Single
	Private bMOUSE_DOWN As Boolean
	
	Private g As Graphics
	Private b As Bitmap 'Buffer
	
	Private TheBlackPixel As Color
	
	Private mWidth As Integer
	Private mHeight As Integer
	
	Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        tocasom()
        InitSnow()
    End Sub

    '----------------------------------------------------------------------
    'Cenário de Inicialização e desenho do Bitmap (Buffer)
    '----------------------------------------------------------------------
    Public Sub InitSnow()
        Dim i As Integer
        Dim iDifference As Integer

        Randomize()

        ' The image file is looked for first in the startup folder, then in its parent. Only if
        ' both fail is a black buffer drawn. A click calls this again, so the old buffer is released first.
        If Not b Is Nothing Then b.Dispose()
        Try 'PEGAR O BITMAP - \BIN\ OU \..\BIN\ ??
            b = System.Drawing.Image.FromFile(Application.StartupPath & "/source.bmp")
            System.Diagnostics.Debug.WriteLine("Bitmap carregado (APP.PATH)")
        Catch
            Try
                b = System.Drawing.Image.FromFile(Application.StartupPath & "/../source.bmp")
                System.Diagnostics.Debug.WriteLine("Bitmap carregado (\..\BIN)")
            Catch
                'Criando
                b = New Bitmap(ClientRectangle.Width + 1, ClientRectangle.Height + 1)
                Dim y As Integer
                Dim x As Integer
                For y = 0 To b.Height - 1
                    For x = 0 To b.Width - 1
                        b.SetPixel(x, y, Color.Black)
                    Next x
                Next y

                System.Diagnostics.Debug.WriteLine("BITMAP CRIADO")
            End Try
        End Try

        'Armazena o Pixel Preto em TheBlackPixel

        TheBlackPixel = b.GetPixel(0, 0)

        mWidth = b.Width - 1
        mHeight = b.Height - 1

        ' "Assenta" a Neve
        For i = 0 To mWidth
            ' The white bottom row is the ground that falling snow lands on.
            b.SetPixel(i, mHeight, Color.White)
        Next

        ' Gera uma nova Neve
        For i = 0 To MAXP
            Call newParticle(i)
            ' Particles start scattered over the whole area rather than all at the top row.
            Snow(i).X = Int(mWidth * Rnd())
            Snow(i).Y = Int(mHeight * Rnd())
        Next

        'Calcula o tamanho da Borda do Formulário
        iDifference = Me.Width - Me.ClientRectangle.Width
        ' The border size is added so that the client area matches the buffer exactly.
        Me.Width = mWidth + iDifference + 1
        iDifference = Me.Height - Me.ClientRectangle.Height
        Me.Height = mHeight + iDifference + 1

        'Cria o Graphics p/ o Form

        If Not g Is Nothing Then g.Dispose()
        g = Me.CreateGraphics()

        ' The timer starts last, because DrawSnow needs b, g and the particles already set up.
        Timer1.Enabled = True
    End Sub


    '----------------------------------------------------------------------
    'Neve...
    '----------------------------------------------------------------------
    'DrawSnow muda as partículas na memória (?) e
    'mostra este na tela
    '----------------------------------------------------------------------

    Public Sub DrawSnow()
        Dim iParticle As Integer
        Dim x, y As Integer
        Dim pix As Color

        'Apaga cada Partícula e a plota na nova posição
        For iParticle = 0 To MAXP
            ' Each particle is erased at its old position just before it is plotted at the new one, so
            ' a moving particle leaves no trail.
            b.SetPixel(Snow(iParticle).oldX, Snow(iParticle).oldY, TheBlackPixel)
            b.SetPixel(Snow(iParticle).X, Snow(iParticle).Y, Color.White)
        Next

        'Mostra a Neve
        g.DrawImage(b, 0, 0)

        ' The current position is saved here so the next frame erases it.
        For iParticle = 0 To MAXP
            Snow(iParticle).oldX = Snow(iParticle).X
            Snow(iParticle).oldY = Snow(iParticle).Y

            ' Computa a Nova Posição
            x = Snow(iParticle).X + Int(2 * Rnd())
            x = x - Int(2 * Rnd())

            ' Nunca vamos furar o WitchSize
            If x < 0 Then x = 0
            ' Capping x below mWidth keeps the later X + 1 lookups inside the buffer.
            If x >= mWidth Then x = mWidth - 1


            ' Verifica se uma nova particula deve ser criada
            ' Uma Nova é criada se a antiga tocou o chão
            If Snow(iParticle).Y >= mHeight Then
                Call newParticle(iParticle)
                GoTo nextone
            End If

            y = Snow(iParticle).Y + 1


            'Descendo
            pix = b.GetPixel(x, y)

            ' If the pixel below is blocked, the particle keeps its old X instead of the drifted
            ' x.
            If pix.Equals(TheBlackPixel) Then
                Snow(iParticle).X = x 'Esta em um Pixel Preto
                Snow(iParticle).Y = y
            Else
                ' Não pode baixar - é um Obstáculo?
                ' Se a Particula esta "Congelada" por um tempo
                ' desde a ultima movimentação
                If Snow(iParticle).iStopped = 10 Then
                    ' Pode andar de lado?
                    If Snow(iParticle).X >= mWidth Then
                        'SE chegar ao final do Bitmap, encerra a linha (MODO COPO)
                        Call newParticle(iParticle)
                        GoTo nextone
                    End If

                    'Verifica se a partícula pode descer e andar para a Direita - \
                    If Snow(iParticle).Y >= mHeight Then
                        Call newParticle(iParticle)
                        GoTo nextone
                    End If

                    'Verifica a Diagonal entre a Direita-Baixo
                    pix = b.GetPixel(Snow(iParticle).X + 1, Snow(iParticle).Y + 1)
                    If pix.Equals(TheBlackPixel) Then
                        Snow(iParticle).X = Snow(iParticle).X + 1
                        Snow(iParticle).Y = Snow(iParticle).Y + 1
                        Snow(iParticle).iStopped = 0 'Simula a Passagem do Tempo
                        GoTo nextone
                    End If

                    ' Senão pode andar para a direita, vamos tentar à esquerda
                    ' Primeiro voltamos ao loop inicial - se a direita estiver
                    ' cheio, vamos procurar à Esquerda.

                    'Verifica a Diagonal entre a Esquerda-Baixo
                    If Snow(iParticle).X > 0 Then

                        pix = b.GetPixel(Snow(iParticle).X - 1, Snow(iParticle).Y + 1)

                        If pix.Equals(TheBlackPixel) Then
                            Snow(iParticle).X = Snow(iParticle).X - 1
                            Snow(iParticle).Y = Snow(iParticle).Y + 1
                            Snow(iParticle).iStopped = 0
                            GoTo nextone
                        End If
                    End If

                    ' With both diagonals blocked, the particle is left where it is and becomes
                    ' settled snow.
                    Call newParticle(iParticle)
                Else
                    Snow(iParticle).iStopped = Snow(iParticle).iStopped + 1
                End If
            End If
nextone:
        Next
    End Sub

    ''' <summary>
    ''' oldX and oldY are reset to 0, so the particle's last pixel is never erased. That pixel stays
    ''' white, which is how snow piles up.
    ''' </summary>
    Public Sub newParticle(ByRef i As Integer)
        Snow(i).X = Int(mWidth * Rnd())
        Snow(i).Y = 0
        Snow(i).oldX = 0
        Snow(i).oldY = 0
        Snow(i).iStopped = 0
    End Sub

    Private Sub frmMain_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The timer is stopped before g is disposed, so no tick draws with disposed graphics.
        Timer1.Enabled = False
        g.Dispose()
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        Call DrawSnow() 'Desenhar o próximo passo da neve...
    End Sub

    Private Sub frmMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Try
            System.Diagnostics.Process.Start("IExplore.exe", "http://www.snowdemo.example")
        Catch
            '...Não leia esta linha {Impossível a Execução de IExplore.exe}
        End Try
        ' Reloading the buffer clears the piled snow and scatters the particles again.
        InitSnow()

    End Sub

    Private Sub tocasom()
        ' The sound plays in the background, so loading continues while it plays.
        My.Computer.Audio.Play(Application.StartupPath & "\jingle.wav")
    End Sub

End Class
