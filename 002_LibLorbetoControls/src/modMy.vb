''' <summary>
''' Shared Computer and application instances. MyComputer supplies keyboard modifier state to
''' RichTextBoxUndo.
''' </summary>
Module modMy
    Public MyComputer As New Devices.Computer
    Public MyApplication As New ApplicationServices.ConsoleApplicationBase

End Module
