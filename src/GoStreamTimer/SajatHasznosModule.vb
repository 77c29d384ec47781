Imports System.IO.Compression
Imports System.Net.Http


Namespace GoStreamTimer
Module SajatHasznosModule

    ''' <summary>
    ''' Megosztott <see cref="HttpClient"/> a H2R visszaszámláló lekérdezéséhez.
    ''' </summary>
    ''' <remarks>
    ''' Timeoutja <b>2 másodperc</b>.
    ''' </remarks>
    Public ReadOnly H2R_http_kliens As New HttpClient With {.Timeout = TimeSpan.FromSeconds(2)}

    ''' <summary>
    ''' vMix localhost API-hívásokra szolgáló, osztott <see cref="HttpClient"/> (pl. #vmidText / #iStartTime leolvasása).
    ''' Timeoutja 2 másodperc.
    ''' </summary>
    Public ReadOnly vmix_http_kliens As New HttpClient With {.Timeout = TimeSpan.FromSeconds(2)}


    ''' <summary>
    ''' Szálbiztos vezérlő érték beállító metódus
    ''' </summary>
    Public Sub SzalbiztosVezerloBeallitas(Of TControl As Control)(ctrl As TControl, setAction As Action(Of TControl))
        ' Invoke runs the action on the thread that owns the control and blocks the caller until
        ' it finishes. When the caller already owns the control, the action runs directly.
        If ctrl.InvokeRequired Then
            ctrl.Invoke(Sub() setAction(ctrl))
            Exit Sub
        Else
            setAction(ctrl)
        End If
    End Sub


End Module
End Namespace
