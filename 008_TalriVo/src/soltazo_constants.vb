''' <summary>
''' The named constants that soltazo_general1 and the programs read. The c_ names hide the
''' product's own text; each stands for a placeholder made of its name alone.
''' </summary>
Public Class soltazo_constants
    ' LOG_LEVEL.ToUpper is compared with this to decide whether debug lines are logged.
    Public Const LOG_LEVEL_DEBUG As String = "DEBUG"

    Public Const c_7HGuu8woTmsOUfXRPdo0 As String = "c_7HGuu8woTmsOUfXRPdo0"
    Public Const c_W1ohY1pkFO2i5Pksrt0T As String = "c_W1ohY1pkFO2i5Pksrt0T"
    Public Const c_aOHChyifVJmyC2qGtyiJ As String = "c_aOHChyifVJmyC2qGtyiJ"
    Public Const c_b2nWkxqhI2Ky0p3FQdhf As String = "c_b2nWkxqhI2Ky0p3FQdhf"
    Public Const c_dqfzJHe7SGAzJEU1iHNP As String = "c_dqfzJHe7SGAzJEU1iHNP"
    Public Const c_drcAZTaCaoAeXD0nwFsovoMjLPm As String = "c_drcAZTaCaoAeXD0nwFsovoMjLPm"
    Public Const c_esmOcDy62xPtV75EY1qL As String = "c_esmOcDy62xPtV75EY1qL"
    Public Const c_hiRhr5rNyqUyNG2VcZyq As String = "c_hiRhr5rNyqUyNG2VcZyq"
    Public Const c_iwghwXcfMVkv5EgUJAj5 As String = "c_iwghwXcfMVkv5EgUJAj5"
    Public Const c_j0048aoyTc09Dnce1BTC As String = "c_j0048aoyTc09Dnce1BTC"
    Public Const c_k0P7rp6ofgjWo1bdukzE As String = "c_k0P7rp6ofgjWo1bdukzE"
    Public Const c_kzdCSgif6MGS8SasZKqS As String = "c_kzdCSgif6MGS8SasZKqS"
    Public Const c_mPOYofNpW0PTlrmY5LpY As String = "c_mPOYofNpW0PTlrmY5LpY"
    Public Const c_nK9yRJG5AQnxnfpQbIsh As String = "c_nK9yRJG5AQnxnfpQbIsh"
    Public Const c_pKlkq6Nm5rCVBkV8HKYHnia As String = "c_pKlkq6Nm5rCVBkV8HKYHnia"
    Public Const c_qxn0ToathUBd9z7rOIRR As String = "c_qxn0ToathUBd9z7rOIRR"
    Public Const c_sg8TCc8PDFrAP5ELAnef As String = "c_sg8TCc8PDFrAP5ELAnef"
    Public Const c_ss6OVFZiILqRWRaotfPgkI As String = "c_ss6OVFZiILqRWRaotfPgkI"
    Public Const c_tsrcIGuACuBhn0ba5TgH As String = "c_tsrcIGuACuBhn0ba5TgH"
    Public Const c_uoLr18eqoir7t2tEMiax As String = "c_uoLr18eqoir7t2tEMiax"
    Public Const c_vz6HSev49t2ZYCm As String = "c_vz6HSev49t2ZYCm"
    Public Const c_wQW0A0fDaZOVpT76KGAA As String = "c_wQW0A0fDaZOVpT76KGAA"
    Public Const c_wlPLMCe6cWZyff8Z9PG9 As String = "c_wlPLMCe6cWZyff8Z9PG9"
    Public Const c_zJ9ClOobEwJ4iTTR5zNE As String = "c_zJ9ClOobEwJ4iTTR5zNE"
End Class
