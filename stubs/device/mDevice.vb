' Device shell (stand-in for the Windows Mobile device). Mono reports Unix, so mMain.Main refuses to
' run; this starts the program the way Main does on the device.
Module mDevice
    Sub Main()
        System.Windows.Forms.Application.Run(New mobserver.fObserver)
    End Sub
End Module
