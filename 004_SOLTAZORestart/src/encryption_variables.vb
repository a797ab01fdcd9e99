''' <summary>
''' Shared key-derivation settings whose fields line up with RijndaelSimple's parameters: the
''' passphrase, salt, hash name and IV come from resources, with 5 iterations and a 256-bit key.
''' </summary>
Public Class encryption_variables
    ' encryption related variables
    Public Shared passPhrase = Global.SOLTAZO_Restart.My.Resources.resources.string01
    Public Shared saltValue = Global.SOLTAZO_Restart.My.Resources.resources.string02
    Public Shared hashAlgorithm = Global.SOLTAZO_Restart.My.Resources.resources.string03
    Public Shared passwordIterations = 5
    Public Shared initVector = Global.SOLTAZO_Restart.My.Resources.resources.string04
    Public Shared keySize = 256
End Class
