' Answers yes-or-no questions about what the current cube selection contains by searching the text
' in the shared VarCubo fields with InStr, which returns 0 when the token is absent. Most
' predicates read VarCuboM and look for a name wrapped in single quotes, so only a complete quoted
' entry matches. The range and Advertised checks search VarCuboH, VarCuboV and VarCuboF instead.
' The any* functions combine the single-code predicates with Or; when sinComillaSimple is True
' they switch to unquoted substring searches that also match inside longer names. Every function
' only reads VarCubo, so they can be called in any order once those strings are set.
Imports System.Data.SQLite
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraCharts
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid

Partial Public Module GenerarCubosDev

    ''' <summary>
    ''' Reports whether any of the sixteen plain promotion codes is selected. With sinComillaSimple
    ''' False (the default) it delegates to the per-code predicates below, each of which needs the
    ''' code enclosed in single quotes. With True it does a bare substring search instead. The
    ''' result starts False and is only ever set to True, so a VarCuboM that is empty or Nothing
    ''' gives False, because InStr returns 0 there.
    ''' </summary>
    Public Function is_anyPROMO(Optional sinComillaSimple As Boolean = False) As Boolean
        Dim ret As Boolean = False
        If sinComillaSimple = False Then
            ' VB Or does not short-circuit, so all sixteen predicates run even after one matches;
            ' they only read VarCuboM, so the outcome is the same. Example: a VarCuboM that
            ' contains 'AFSAL_B' but no 'AFSAL' gives False here, because is_AFSAL needs the
            ' closing quote right after AFSAL.
            If is_AFSAL() Or is_BONUS() Or is_DEMO() Or is_DSC() Or is_EXTRA() Or is_FINAN() Or is_GOVMT() Or is_INS() Or is_LEAS() Or is_OFFER() Or is_PRICE() Or is_RGALL() Or is_SCRAP() Or is_STOCK() Or is_TEST() Or is_TRADN() Then
                ret = True
            End If
        Else
            ' The unquoted search matches the letters anywhere, so it is broader than the quoted
            ' branch. 'DSC_B' or 'MSDSC' both satisfy the DSC test, and 'EXTRA_B' satisfies EXTRA,
            ' so brand, dealer and tax variants make this branch return True as well.
            If InStr(1, VarCubo.VarCuboM, "AFSAL") <> 0 Or InStr(1, VarCubo.VarCuboM, "BONUS") <> 0 Or InStr(1, VarCubo.VarCuboM, "DEMO") <> 0 Or InStr(1, VarCubo.VarCuboM, "DSC") <> 0 Or InStr(1, VarCubo.VarCuboM, "EXTRA") <> 0 Or InStr(1, VarCubo.VarCuboM, "FINAN") <> 0 Or InStr(1, VarCubo.VarCuboM, "GOVMT") <> 0 Or InStr(1, VarCubo.VarCuboM, "INS") <> 0 Or InStr(1, VarCubo.VarCuboM, "LEAS") <> 0 Or InStr(1, VarCubo.VarCuboM, "OFFER") <> 0 Or InStr(1, VarCubo.VarCuboM, "PRICE") <> 0 Or InStr(1, VarCubo.VarCuboM, "RGALL") <> 0 Or InStr(1, VarCubo.VarCuboM, "SCRAP") <> 0 Or InStr(1, VarCubo.VarCuboM, "STOCK") <> 0 Or InStr(1, VarCubo.VarCuboM, "TEST") <> 0 Or InStr(1, VarCubo.VarCuboM, "TRADN") <> 0 Then
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Follows the same two-mode pattern as is_anyPROMO, but over seven promotion groups. The
    ''' quoted mode relies on the is_group_ predicates, and the unquoted mode on plain substring
    ''' search of VarCuboM.
    ''' </summary>
    Public Function is_anyGroupPROMO(Optional sinComillaSimple As Boolean = False) As Boolean
        Dim ret As Boolean = False
        If sinComillaSimple = False Then
            If is_group_CASH() Or is_group_TRADE_IN() Or is_group_G_FINAN() Or is_group_PRODUCT() Or is_group_SERVICE() Or is_group_DEALER() Or is_group_OTHER() Then
                ret = True
            End If
        Else
            ' CASH, OTHER, PRODUCT and the rest are matched wherever they appear in VarCuboM,
            ' including inside a longer measure name, so a name that merely contains one of these
            ' words returns True.
            If InStr(1, VarCubo.VarCuboM, "CASH") <> 0 Or InStr(1, VarCubo.VarCuboM, "TRADE_IN") <> 0 Or InStr(1, VarCubo.VarCuboM, "G_FINAN") <> 0 Or InStr(1, VarCubo.VarCuboM, "PRODUCT") <> 0 Or InStr(1, VarCubo.VarCuboM, "SERVICE") <> 0 Or InStr(1, VarCubo.VarCuboM, "DEALER") <> 0 Or InStr(1, VarCubo.VarCuboM, "OTHER") <> 0 Then
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' This is the _B counterpart of is_anyPROMO. The quoted mode tests the _B predicates, and the
    ''' unquoted mode looks for the _B codes as substrings.
    ''' </summary>
    Public Function is_anyPROMO_BRAND(Optional sinComillaSimple As Boolean = False) As Boolean
        Dim ret As Boolean = False
        If sinComillaSimple = False Then
            If is_AFSAL_B() Or is_BONUS_B() Or is_DEMO_B() Or is_DSC_B() Or is_EXTRA_B() Or is_FINAN_B() Or is_GOVMT_B() Or is_INS_B() Or is_LEAS_B() Or is_OFFER_B() Or is_PRICE_B() Or is_RGALL_B() Or is_SCRAP_B() Or is_STOCK_B() Or is_TEST_B() Or is_TRADN_B() Then
                ret = True
            End If
        Else
            ' Every token here carries the _B suffix, so a plain code such as AFSAL alone does not
            ' satisfy this branch; AFSAL_B, with or without quotes, does.
            If InStr(1, VarCubo.VarCuboM, "AFSAL_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "BONUS_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "DEMO_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "DSC_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "EXTRA_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "FINAN_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "GOVMT_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "INS_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "LEAS_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "OFFER_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "PRICE_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "RGALL_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "SCRAP_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "STOCK_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "TEST_B") <> 0 Or InStr(1, VarCubo.VarCuboM, "TRADN_B") <> 0 Then
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Applies the same two-mode scheme to the _D suffix.
    ''' </summary>
    Public Function is_anyPROMO_DEALER(Optional sinComillaSimple As Boolean = False) As Boolean
        Dim ret As Boolean = False
        If sinComillaSimple = False Then
            If is_AFSAL_D() Or is_BONUS_D() Or is_DEMO_D() Or is_DSC_D() Or is_EXTRA_D() Or is_FINAN_D() Or is_GOVMT_D() Or is_INS_D() Or is_LEAS_D() Or is_OFFER_D() Or is_PRICE_D() Or is_RGALL_D() Or is_SCRAP_D() Or is_STOCK_D() Or is_TEST_D() Or is_TRADN_D() Then
                ret = True
            End If
        Else
            ' No delimiter is required, so an unquoted DSC_D also matches a longer name that
            ' begins with DSC_D.
            If InStr(1, VarCubo.VarCuboM, "AFSAL_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "BONUS_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "DEMO_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "DSC_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "EXTRA_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "FINAN_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "GOVMT_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "INS_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "LEAS_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "OFFER_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "PRICE_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "RGALL_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "SCRAP_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "STOCK_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "TEST_D") <> 0 Or InStr(1, VarCubo.VarCuboM, "TRADN_D") <> 0 Then
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Applies the same two-mode scheme to the _T suffix, giving True if any of the sixteen _T
    ''' codes is present in VarCuboM.
    ''' </summary>
    Public Function is_anyPROMO_TAXES(Optional sinComillaSimple As Boolean = False) As Boolean
        Dim ret As Boolean = False
        If sinComillaSimple = False Then
            If is_AFSAL_T() Or is_BONUS_T() Or is_DEMO_T() Or is_DSC_T() Or is_EXTRA_T() Or is_FINAN_T() Or is_GOVMT_T() Or is_INS_T() Or is_LEAS_T() Or is_OFFER_T() Or is_PRICE_T() Or is_RGALL_T() Or is_SCRAP_T() Or is_STOCK_T() Or is_TEST_T() Or is_TRADN_T() Then
                ret = True
            End If
        Else
            If InStr(1, VarCubo.VarCuboM, "AFSAL_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "BONUS_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "DEMO_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "DSC_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "EXTRA_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "FINAN_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "GOVMT_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "INS_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "LEAS_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "OFFER_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "PRICE_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "RGALL_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "SCRAP_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "STOCK_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "TEST_T") <> 0 Or InStr(1, VarCubo.VarCuboM, "TRADN_T") <> 0 Then
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Checks for the Regist. entry. Quoted mode requires 'Regist.' exactly between quotes, while
    ''' sinComillaSimple True accepts Regist. anywhere, including inside a longer name.
    ''' </summary>
    Public Function is_Matricul(Optional sinComillaSimple As Boolean = False) As Boolean
        Dim ret As Boolean = False
        If sinComillaSimple = False Then
            If InStr(1, VarCubo.VarCuboM, "'Regist.'") <> 0 Then
                ret = True
            End If
        Else
            If InStr(1, VarCubo.VarCuboM, "Regist.") <> 0 Then
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Returns True when either of two APB totals is requested. The second check can only add True,
    ''' never clear it, so the two Ifs act as an Or. The closing quote keeps the two apart: 'Total
    ''' APB%' does not contain Total APB followed directly by a quote, so each total needs its own
    ''' test.
    ''' </summary>
    Public Function is_Benefit() As Boolean

        Dim ret As Boolean = False

        If InStr(1, VarCubo.VarCuboM, "'Total APB'") <> 0 Then
            ret = True
        End If

        If InStr(1, VarCubo.VarCuboM, "'Total APB%'") <> 0 Then
            ret = True
        End If

        Return ret

    End Function

    ''' <summary>
    ''' The range predicates look at VarCuboH, VarCuboV and VarCuboF rather than VarCuboM. They
    ''' return True if the quoted name appears in any one of the three, and all three strings are
    ''' always searched.
    ''' </summary>
    Public Function is_CC_Range() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboH, "'CC ranges'") <> 0 Then
            ret = True
        End If
        If InStr(1, VarCubo.VarCuboV, "'CC ranges'") <> 0 Then
            ret = True
        End If
        If InStr(1, VarCubo.VarCuboF, "'CC ranges'") <> 0 Then
            ret = True
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Uses the same three-string search as is_CC_Range, here for 'CV ranges'.
    ''' </summary>
    Public Function is_CV_Range() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboH, "'CV ranges'") <> 0 Then
            ret = True
        End If
        If InStr(1, VarCubo.VarCuboV, "'CV ranges'") <> 0 Then
            ret = True
        End If
        If InStr(1, VarCubo.VarCuboF, "'CV ranges'") <> 0 Then
            ret = True
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Uses the same three-string search for 'Co2 ranges'; a hit in any single string is enough.
    ''' </summary>
    Public Function is_Co2_Range() As Boolean
        Dim ret As Boolean = False

        If InStr(1, VarCubo.VarCuboH, "'Co2 ranges'") <> 0 Then
            ret = True
        End If

        If InStr(1, VarCubo.VarCuboV, "'Co2 ranges'") <> 0 Then
            ret = True
        End If

        If InStr(1, VarCubo.VarCuboF, "'Co2 ranges'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Looks for 'Price ranges' in any of the three strings. This is unrelated to is_PRICE, which
    ''' reads only VarCuboM for 'PRICE'.
    ''' </summary>
    Public Function is_Price_Range() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboH, "'Price ranges'") <> 0 Then
            ret = True
        End If
        If InStr(1, VarCubo.VarCuboV, "'Price ranges'") <> 0 Then
            ret = True
        End If
        If InStr(1, VarCubo.VarCuboF, "'Price ranges'") <> 0 Then
            ret = True
        End If
        Return ret
    End Function

    ''' <summary>
    ''' The single-token predicates from here on test VarCuboM only and need the surrounding single
    ''' quotes, so the name must appear as a complete quoted entry.
    ''' </summary>
    Public Function is_APB_TAX_excl() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'APB TAX excl'") <> 0 Then
            ret = True
        End If

        Return ret

    End Function

    Public Function is_Other_Contrib() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'Other.Contrib'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_Promotions_Tax_excl() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'Promotions Tax excl'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' This is the unquoted twin of is_Promotions_Tax_excl: any text containing Promotions Tax excl
    ''' counts. So every case that satisfies the quoted version also satisfies this one, plus longer
    ''' names that embed the phrase.
    ''' </summary>
    Public Function is_Promotions_Tax_excl_SinComillas() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "Promotions Tax excl") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' The 'Total Brand', 'Total Dealer' and 'Total Taxes' tests look for the totals entries
    ''' themselves, not for any of the _B, _D or _T promotion codes checked by the any* functions.
    ''' </summary>
    Public Function is_Brand() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'Total Brand'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_Dealer() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'Total Dealer'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_Taxes() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'Total Taxes'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_Effort() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'Effort'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Like the range predicates, this searches VarCuboH, VarCuboV and VarCuboF for 'Advertised',
    ''' not VarCuboM.
    ''' </summary>
    Public Function is_Advertised() As Boolean
        Dim ret As Boolean = False

        If InStr(1, VarCubo.VarCuboH, "'Advertised'") <> 0 Then
            ret = True
        End If
        If InStr(1, VarCubo.VarCuboV, "'Advertised'") <> 0 Then
            ret = True
        End If
        If InStr(1, VarCubo.VarCuboF, "'Advertised'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Combines twelve predicates covering the MSBEST and MSDSC codes and their variants. Like the
    ''' any* functions it uses a non-short-circuit Or, but it has no unquoted mode.
    ''' </summary>
    Public Function is_MysteryShopping() As Boolean
        Dim ret As Boolean = False

        If is_MSBEST() Or is_MSBEST_B() Or is_MSBEST_D() Or is_MSBEST_T() Or is_MSDSC() Or is_MSDSC_B() Or is_MSDSC_D() Or is_MSDSC_T() Or is_MSDSC_percent() Or is_MSDSC_Price() Or is_MSBEST_percent() Or is_MSBEST_Price() Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' These per-code predicates are the ones is_anyPROMO uses in quoted mode. Each matches only
    ''' the quoted code, so 'AFSAL' is found but 'AFSAL_B' is not.
    ''' </summary>
    Public Function is_AFSAL() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'AFSAL'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_BONUS() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'BONUS'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_DEMO() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'DEMO'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' The quotes matter most for short codes: 'DSC' is not found inside 'MSDSC' or 'DSC_B',
    ''' because a quote must sit directly before and after the letters.
    ''' </summary>
    Public Function is_DSC() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'DSC'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_EXTRA() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'EXTRA'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_FINAN() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'FINAN'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_GOVMT() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'GOVMT'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' INS is only three letters long; the quotes keep it from matching inside other names that
    ''' contain those letters.
    ''' </summary>
    Public Function is_INS() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'INS'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_LEAS() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'LEAS'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' MARFIX and MARVAR are not in is_anyPROMO's list, so selecting them alone leaves that
    ''' function False.
    ''' </summary>
    Public Function is_MARFIX() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'MARFIX'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_MARVAR() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'MARVAR'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' MSBEST and MSDSC feed is_MysteryShopping rather than is_anyPROMO.
    ''' </summary>
    Public Function is_MSBEST() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'MSBEST'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_MSDSC() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'MSDSC'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_OFFER() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'OFFER'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_PRICE() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'PRICE'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_RGALL() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'RGALL'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_SCRAP() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'SCRAP'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_STOCK() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'STOCK'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_TEST() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'TEST'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    Public Function is_TRADN() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'TRADN'") <> 0 Then
            ret = True
        End If

        Return ret
    End Function

    'FUNCIONES DE "BRAND"
    Public Function is_AFSAL_B() As Boolean
        ' These _B predicates are the ones is_anyPROMO_BRAND uses in quoted mode. Each requires
        ' the full quoted token, such as 'AFSAL_B', so a plain 'AFSAL' leaves the result False.
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'AFSAL_B'") <> 0 Then
            ret = True
        End If

        Return ret


    End Function

    Public Function is_BONUS_B() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'BONUS_B'") <> 0 Then
            ret = True
        End If

        Return ret

    End Function

    Public Function is_DEMO_B() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'DEMO_B'") <> 0 Then
            ret = True
        End If

        Return ret

    End Function

    Public Function is_DSC_B() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'DSC_B'") <> 0 Then
            ret = True
        End If

        Return ret


    End Function

    ''' <summary>
    ''' Applies the same quoted _B test to EXTRA_B; 'EXTRA' alone does not satisfy it, even though
    ''' the unquoted EXTRA search in is_anyPROMO would match 'EXTRA_B'.
    ''' </summary>
    Public Function is_EXTRA_B() As Boolean
        Dim ret As Boolean = False
        If InStr(1, VarCubo.VarCuboM, "'EXTRA_B'") <> 0 Then
            ret = True
        End If

        Return ret


    End Function



End Module
