' Reports which named measures, groups, derived percentages and prices a cube selection contains,
' plus whether a segment appears on any axis. Each function looks for one single-quoted token in
' the shared VarCubo strings. The measure checks read only VarCubo.VarCuboM, and is_Segmento reads
' VarCuboH, VarCuboV and VarCuboF. The functions keep no state of their own and can be called in
' any order, but they only reflect what the VarCubo strings hold at the moment of the call. That
' means they must run after those strings are filled.
Imports System.Windows.Forms
Partial Public Module GenerarCubosDev

    ''' <summary>
    ''' True when the token 'FINAN_B', quotes included, occurs anywhere in VarCuboM. The quotes make
    ''' the match whole-token, so a longer name such as 'FINAN_BX' does not count.
    ''' </summary>
    Function is_FINAN_B() As Boolean
        ' Sets the function's return value before the search, so reaching End Function without a
        ' match yields False.
        is_FINAN_B = False
        ' InStr returns the 1-based position of the match or 0 when absent, and also 0 when
        ' VarCuboM is Nothing or empty. The If converts that Integer to Boolean, so any position
        ' counts as True. For example, with VarCuboM = "'FINAN_B','PRICE_D'" the search returns 1
        ' and the function returns True.
        If InStr(1, VarCubo.VarCuboM, "'FINAN_B'") Then
            Return True
        End If
    End Function

    Function is_GOVMT_B() As Boolean
        is_GOVMT_B = False
        If InStr(1, VarCubo.VarCuboM, "'GOVMT_B'") Then
            Return True
        End If
    End Function

    Function is_INS_B() As Boolean
        is_INS_B = False
        If InStr(1, VarCubo.VarCuboM, "'INS_B'") Then
            Return True
        End If
    End Function

    Function is_LEAS_B() As Boolean
        is_LEAS_B = False
        If InStr(1, VarCubo.VarCuboM, "'LEAS_B'") Then
            Return True
        End If
    End Function

    Function is_MARFIX_B() As Boolean
        is_MARFIX_B = False
        ' Only the first occurrence is needed, because a duplicated token still gives a non-zero
        ' position and the same True result.
        If InStr(1, VarCubo.VarCuboM, "'MARFIX_B'") Then
            Return True
        End If
    End Function

    Function is_MARVAR_B() As Boolean
        is_MARVAR_B = False
        If InStr(1, VarCubo.VarCuboM, "'MARVAR_B'") Then
            Return True
        End If
    End Function

    Function is_MSBEST_B() As Boolean
        is_MSBEST_B = False
        If InStr(1, VarCubo.VarCuboM, "'MSBEST_B'") Then
            Return True
        End If
    End Function

    Function is_MSDSC_B() As Boolean
        is_MSDSC_B = False
        ' 'MSDSC_B' is distinct from 'MSDSC%' and 'MSDSC Price', which have their own checks
        ' further down. The closing quote right after the suffix keeps the three from matching
        ' each other.
        If InStr(1, VarCubo.VarCuboM, "'MSDSC_B'") Then
            Return True
        End If
    End Function

    Function is_OFFER_B() As Boolean
        is_OFFER_B = False
        If InStr(1, VarCubo.VarCuboM, "'OFFER_B'") Then
            Return True
        End If
    End Function

    Function is_PRICE_B() As Boolean
        is_PRICE_B = False
        If InStr(1, VarCubo.VarCuboM, "'PRICE_B'") Then
            Return True
        End If
    End Function

    Function is_RGALL_B() As Boolean
        is_RGALL_B = False
        If InStr(1, VarCubo.VarCuboM, "'RGALL_B'") Then
            Return True
        End If
    End Function

    Function is_SCRAP_B() As Boolean
        is_SCRAP_B = False
        If InStr(1, VarCubo.VarCuboM, "'SCRAP_B'") Then
            Return True
        End If
    End Function

    Function is_STOCK_B() As Boolean
        is_STOCK_B = False
        If InStr(1, VarCubo.VarCuboM, "'STOCK_B'") Then
            Return True
        End If
    End Function

    Function is_TEST_B() As Boolean
        is_TEST_B = False
        If InStr(1, VarCubo.VarCuboM, "'TEST_B'") Then
            Return True
        End If
    End Function

    Function is_TRADN_B() As Boolean
        is_TRADN_B = False
        If InStr(1, VarCubo.VarCuboM, "'TRADN_B'") Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' The _D family repeats the _B checks with a different suffix and adds AFSAL, BONUS, DEMO, DSC
    ''' and EXTRA. Each function tests VarCuboM for exactly one quoted name.
    ''' </summary>
    Function is_AFSAL_D() As Boolean
        is_AFSAL_D = False
        If InStr(1, VarCubo.VarCuboM, "'AFSAL_D'") Then
            Return True
        End If
    End Function

    Function is_BONUS_D() As Boolean
        is_BONUS_D = False
        If InStr(1, VarCubo.VarCuboM, "'BONUS_D'") Then
            Return True
        End If
    End Function

    Function is_DEMO_D() As Boolean
        is_DEMO_D = False
        If InStr(1, VarCubo.VarCuboM, "'DEMO_D'") Then
            Return True
        End If
    End Function

    Function is_DSC_D() As Boolean
        is_DSC_D = False
        ' The search for 'DSC_D' cannot fire on a selection that holds only 'MSDSC_D', because the
        ' opening quote must sit directly before the D. In "'MSDSC_D'", the character before DSC
        ' is S, so InStr returns 0 here.
        If InStr(1, VarCubo.VarCuboM, "'DSC_D'") Then
            Return True
        End If
    End Function

    Function is_EXTRA_D() As Boolean
        is_EXTRA_D = False
        If InStr(1, VarCubo.VarCuboM, "'EXTRA_D'") Then
            Return True
        End If
    End Function

    Function is_FINAN_D() As Boolean
        is_FINAN_D = False
        If InStr(1, VarCubo.VarCuboM, "'FINAN_D'") Then
            Return True
        End If
    End Function

    Function is_GOVMT_D() As Boolean
        is_GOVMT_D = False
        If InStr(1, VarCubo.VarCuboM, "'GOVMT_D'") Then
            Return True
        End If
    End Function

    Function is_INS_D() As Boolean
        is_INS_D = False
        ' Same pattern: a zero InStr result leaves the preset False, and a non-zero result returns
        ' True at once.
        If InStr(1, VarCubo.VarCuboM, "'INS_D'") Then
            Return True
        End If
    End Function

    Function is_LEAS_D() As Boolean
        is_LEAS_D = False
        If InStr(1, VarCubo.VarCuboM, "'LEAS_D'") Then
            Return True
        End If
    End Function

    Function is_MARFIX_D() As Boolean
        is_MARFIX_D = False
        If InStr(1, VarCubo.VarCuboM, "'MARFIX_D'") Then
            Return True
        End If
    End Function

    Function is_MARVAR_D() As Boolean
        is_MARVAR_D = False
        If InStr(1, VarCubo.VarCuboM, "'MARVAR_D'") Then
            Return True
        End If
    End Function

    Function is_MSBEST_D() As Boolean
        is_MSBEST_D = False
        If InStr(1, VarCubo.VarCuboM, "'MSBEST_D'") Then
            Return True
        End If
    End Function

    Function is_MSDSC_D() As Boolean
        is_MSDSC_D = False
        If InStr(1, VarCubo.VarCuboM, "'MSDSC_D'") Then
            Return True
        End If
    End Function

    Function is_OFFER_D() As Boolean
        is_OFFER_D = False
        If InStr(1, VarCubo.VarCuboM, "'OFFER_D'") Then
            Return True
        End If
    End Function

    Function is_PRICE_D() As Boolean
        is_PRICE_D = False
        If InStr(1, VarCubo.VarCuboM, "'PRICE_D'") Then
            Return True
        End If
    End Function

    Function is_RGALL_D() As Boolean
        is_RGALL_D = False
        If InStr(1, VarCubo.VarCuboM, "'RGALL_D'") Then
            Return True
        End If
    End Function

    Function is_SCRAP_D() As Boolean
        is_SCRAP_D = False
        If InStr(1, VarCubo.VarCuboM, "'SCRAP_D'") Then
            Return True
        End If
    End Function

    Function is_STOCK_D() As Boolean
        is_STOCK_D = False
        If InStr(1, VarCubo.VarCuboM, "'STOCK_D'") Then
            Return True
        End If
    End Function

    Function is_TEST_D() As Boolean
        is_TEST_D = False
        If InStr(1, VarCubo.VarCuboM, "'TEST_D'") Then
            Return True
        End If
    End Function

    Function is_TRADN_D() As Boolean
        is_TRADN_D = False
        If InStr(1, VarCubo.VarCuboM, "'TRADN_D'") Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' The _T family mirrors the _D list name for name. Adding a new measure therefore means adding
    ''' one function per suffix that the callers query.
    ''' </summary>
    Function is_AFSAL_T() As Boolean
        is_AFSAL_T = False
        If InStr(1, VarCubo.VarCuboM, "'AFSAL_T'") Then
            Return True
        End If
    End Function

    Function is_BONUS_T() As Boolean
        is_BONUS_T = False
        If InStr(1, VarCubo.VarCuboM, "'BONUS_T'") Then
            Return True
        End If
    End Function

    Function is_DEMO_T() As Boolean
        is_DEMO_T = False
        If InStr(1, VarCubo.VarCuboM, "'DEMO_T'") Then
            Return True
        End If
    End Function

    Function is_DSC_T() As Boolean
        is_DSC_T = False
        ' As with is_DSC_D, the quoted token keeps 'DSC_T' from matching inside 'MSDSC_T'.
        If InStr(1, VarCubo.VarCuboM, "'DSC_T'") Then
            Return True
        End If
    End Function

    Function is_EXTRA_T() As Boolean
        is_EXTRA_T = False
        If InStr(1, VarCubo.VarCuboM, "'EXTRA_T'") Then
            Return True
        End If
    End Function

    Function is_FINAN_T() As Boolean
        is_FINAN_T = False
        If InStr(1, VarCubo.VarCuboM, "'FINAN_T'") Then
            Return True
        End If
    End Function

    Function is_GOVMT_T() As Boolean
        is_GOVMT_T = False
        If InStr(1, VarCubo.VarCuboM, "'GOVMT_T'") Then
            Return True
        End If
    End Function

    Function is_INS_T() As Boolean
        is_INS_T = False
        ' 'INS_T' is matched only as a whole quoted name. For example, a selection holding
        ' "'INS_B'" alone makes InStr return 0 here, so the result is False.
        If InStr(1, VarCubo.VarCuboM, "'INS_T'") Then
            Return True
        End If
    End Function

    Function is_LEAS_T() As Boolean
        is_LEAS_T = False
        If InStr(1, VarCubo.VarCuboM, "'LEAS_T'") Then
            Return True
        End If
    End Function

    Function is_MARFIX_T() As Boolean
        is_MARFIX_T = False
        If InStr(1, VarCubo.VarCuboM, "'MARFIX_T'") Then
            Return True
        End If
    End Function

    Function is_MARVAR_T() As Boolean
        is_MARVAR_T = False
        If InStr(1, VarCubo.VarCuboM, "'MARVAR_T'") Then
            Return True
        End If
    End Function

    Function is_MSBEST_T() As Boolean
        is_MSBEST_T = False
        If InStr(1, VarCubo.VarCuboM, "'MSBEST_T'") Then
            Return True
        End If
    End Function

    Function is_MSDSC_T() As Boolean
        is_MSDSC_T = False
        If InStr(1, VarCubo.VarCuboM, "'MSDSC_T'") Then
            Return True
        End If
    End Function

    Function is_OFFER_T() As Boolean
        is_OFFER_T = False
        If InStr(1, VarCubo.VarCuboM, "'OFFER_T'") Then
            Return True
        End If
    End Function

    Function is_PRICE_T() As Boolean
        is_PRICE_T = False
        If InStr(1, VarCubo.VarCuboM, "'PRICE_T'") Then
            Return True
        End If
    End Function

    Function is_RGALL_T() As Boolean
        is_RGALL_T = False
        If InStr(1, VarCubo.VarCuboM, "'RGALL_T'") Then
            ' The T-suffixed checks are independent of the B and D ones. A selection may make
            ' several of them True at once, and none excludes another.
            Return True
        End If
    End Function

    Function is_SCRAP_T() As Boolean
        is_SCRAP_T = False
        If InStr(1, VarCubo.VarCuboM, "'SCRAP_T'") Then
            Return True
        End If
    End Function

    Function is_STOCK_T() As Boolean
        is_STOCK_T = False
        If InStr(1, VarCubo.VarCuboM, "'STOCK_T'") Then
            Return True
        End If
    End Function

    Function is_TEST_T() As Boolean
        is_TEST_T = False
        If InStr(1, VarCubo.VarCuboM, "'TEST_T'") Then
            Return True
        End If
    End Function

    Function is_TRADN_T() As Boolean
        is_TRADN_T = False
        If InStr(1, VarCubo.VarCuboM, "'TRADN_T'") Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' Unlike the measure checks, this function searches three axis strings for the quoted name
    ''' 'Segment': VarCuboH first, then VarCuboV, then VarCuboF. It returns True on the first string
    ''' that holds it.
    ''' </summary>
    Function is_Segmento() As Boolean
        is_Segmento = False
        ' A match on VarCuboH returns immediately, so the later strings are not searched. A
        ' Nothing or empty axis string just yields 0 and moves on to the next test.
        If InStr(1, VarCubo.VarCuboH, "'Segment'") Then
            Return True
        End If
        If InStr(1, VarCubo.VarCuboV, "'Segment'") Then
            Return True
        End If
        ' Reached only when neither VarCuboH nor VarCuboV contained the token. If VarCuboF lacks
        ' it too, control falls to End Function with the preset False.
        If InStr(1, VarCubo.VarCuboF, "'Segment'") Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' The group checks look for a bare quoted group name in VarCuboM. 'CASH' is found only if that
    ''' exact quoted text is present, not when it appears as part of a longer quoted name.
    ''' </summary>
    Function is_group_CASH() As Boolean
        is_group_CASH = False
        If InStr(1, VarCubo.VarCuboM, "'CASH'") Then
            Return True
        End If
    End Function

    Function is_group_TRADE_IN() As Boolean
        is_group_TRADE_IN = False
        ' 'TRADE_IN' and the measure prefix TRADN differ in spelling, so this check and the TRADN
        ' checks never match each other's tokens.
        If InStr(1, VarCubo.VarCuboM, "'TRADE_IN'") Then
            Return True
        End If
    End Function

    Function is_group_G_FINAN() As Boolean
        is_group_G_FINAN = False
        ' 'G_FINAN' needs the quote directly before the G, so the FINAN_B/D/T tokens do not
        ' satisfy it, and 'G_FINAN' does not satisfy them.
        If InStr(1, VarCubo.VarCuboM, "'G_FINAN'") Then
            Return True
        End If
    End Function

    Function is_group_PRODUCT() As Boolean
        is_group_PRODUCT = False
        If InStr(1, VarCubo.VarCuboM, "'PRODUCT'") Then
            Return True
        End If
    End Function

    Function is_group_SERVICE() As Boolean
        is_group_SERVICE = False
        If InStr(1, VarCubo.VarCuboM, "'SERVICE'") Then
            Return True
        End If
    End Function

    Function is_group_DEALER() As Boolean
        is_group_DEALER = False
        If InStr(1, VarCubo.VarCuboM, "'DEALER'") Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' 'OTHER' is matched as a whole quoted word, so it does not fire for other group names that
    ''' merely contain those letters.
    ''' </summary>
    Function is_group_OTHER() As Boolean
        is_group_OTHER = False
        If InStr(1, VarCubo.VarCuboM, "'OTHER'") Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' The token includes a space and a percent sign, 'Total APB%'. The search text must match
    ''' exactly for InStr to return a position.
    ''' </summary>
    Function is_TotalAPB_percent() As Boolean
        is_TotalAPB_percent = False
        If InStr(1, VarCubo.VarCuboM, "'Total APB%'") Then
            Return True
        End If
    End Function

    Function is_MSDSC_percent() As Boolean
        is_MSDSC_percent = False
        ' 'MSDSC%' ends in a percent sign before the closing quote, which keeps it apart from
        ' 'MSDSC_B', 'MSDSC_D', 'MSDSC_T' and 'MSDSC Price'.
        If InStr(1, VarCubo.VarCuboM, "'MSDSC%'") Then
            Return True
        End If
    End Function

    Function is_MSBEST_percent() As Boolean
        is_MSBEST_percent = False
        If InStr(1, VarCubo.VarCuboM, "'MSBEST%'") Then
            Return True
        End If
    End Function

    Function is_MSDSC_Price() As Boolean
        is_MSDSC_Price = False
        ' The price tokens contain a space, 'MSDSC Price' and 'MSBEST Price'. For example,
        ' VarCuboM = "'MSBEST Price'" makes is_MSBEST_Price True, while is_MSBEST_percent and the
        ' MSBEST_B/D/T checks all return False.
        If InStr(1, VarCubo.VarCuboM, "'MSDSC Price'") Then
            Return True
        End If
    End Function

    Function is_MSBEST_Price() As Boolean
        is_MSBEST_Price = False
        If InStr(1, VarCubo.VarCuboM, "'MSBEST Price'") Then
            Return True
        End If
    End Function

End Module
