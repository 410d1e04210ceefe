Option Strict Off
Option Explicit On
Module Snow_Module
    'MAXP contém o número máximo de pixels
    'que pode ter no buffer ao mesmo tempo
    Public Const MAXP As Integer = 400

    Structure xParticle
        ' Ponto Atual
        Dim X As Integer
        Dim Y As Integer
        ' Ponto Anterior
        Dim oldX As Integer
        Dim oldY As Integer
        ' Tempo de Congelamento/Desvio
        Dim iStopped As Integer
    End Structure

    ''' <summary>
    ''' The loops run 0 To MAXP, so 401 particles move. Slot MAXP + 1 is never used.
    ''' </summary>
    Public Snow(MAXP + 1) As xParticle 'Constrói o Buffer/Pilha de Neve
End Module
