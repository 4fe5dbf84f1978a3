''' <summary>
''' Creates one shared settings object on the default config.xml path.
''' </summary>
Module Module1

    Public Xml_config As New Velbevex.Config.Xml_Config

End Module
