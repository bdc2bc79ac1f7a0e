Option Strict On
Option Explicit On
Module modCommand

    ''' <summary>
    ''' Returns Nothing whatever the caller needs, so callers get a null reference, not an empty
    ''' list.
    ''' </summary>
    Function getCommandsA() As ArrayList
        Return Nothing
    End Function

End Module
