Imports System.Globalization
Imports System.Resources


Namespace My

    ''' <summary>
    ''' Strings from Resources.resx, written by hand (no generator runs for it).
    ''' </summary>
    <Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private _resourceManager As ResourceManager = Nothing

        Friend ReadOnly Property ResourceManager As ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    _resourceManager = New ResourceManager("drasatra.Resources", GetType(Resources).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property

        Friend Property Culture As CultureInfo = Nothing

        ''' <summary>
        ''' The plugin's name: its DLL is PLUGIN_NAME & ".dll", and the log file is named from it.
        ''' </summary>
        Friend ReadOnly Property PLUGIN_NAME As String
            Get
                Return ResourceManager.GetString("PLUGIN_NAME", Culture)
            End Get
        End Property
    End Module

End Namespace
