#Region " Option "

Imports MySql.Data.MySqlClient.MySqlConnection
Imports POSMySQL.POSControl.CDBUtil
Imports POSMySQL.POSControl.UtilityFunction
Imports BackOfficeClass.Configuration.DefaultText
Imports BackOfficeClass.Configuration.CCategory
Imports BackOfficeClass.Configuration.CProperties
Imports BackOfficeClass.Configuration.CPreferences
Imports POSMySQL.RestaurantTable.AppTable
Imports POSMySQL.Member.AppMembers
Imports POSMySQL.GlobalFunctions.FormatText
Imports POSMySQL.Purchasing.POFunctions
Imports POSMySQL.GlobalFunctions.MyDateTime
Imports POSMySQL.Product.ProductControlClass.ProductInfo
Imports POSMySQL.ControlSystem
Imports System.Configuration
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Web

Imports System.Security
Imports System.Security.Cryptography
Imports System.Web.Configuration
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports pRoMiSeLanguage
Imports ClsPromotions
Imports POSMySQL
Imports System.Globalization
#End Region

''' <summary>
''' Page class for a step-by-step editor of one promotion price group. Nine HTML tables act as
''' wizard panels, and PanelView shows one of them at a time. The button handlers only switch
''' panels, while btYes_Click reads the controls of every panel and writes them in one transaction.
''' Page_Load opens the shared connection that Page_Unload closes. On first load it binds the lists
''' and restores the saved settings for the price group named by the LinkID query value.
''' PriceGroupID, PromoType and hdfPage carry state between postbacks.
''' </summary>
Public Class Promotions_Promotion_link
    Inherits System.Web.UI.Page

#Region "Controls"
    ''' <summary>
    ''' Holds the price group being edited. Page_Load fills it from the LinkID query value on first
    ''' load only, and later postbacks get it back from the form. btYes_Click keys every update,
    ''' delete and link insert on this value.
    ''' </summary>
    Protected WithEvents PriceGroupID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Copy of the PromoType query value, taken on first load. btYes_Click branches on this field:
    ''' 1 selects the detailed discount fields and 2 selects the promotion level lists. Any other
    ''' value saves nothing.
    ''' </summary>
    Protected WithEvents PromoType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Remembers which selection list the user left through Next. btNextPage1_Click resets it to 0,
    ''' and Next on each list sets that list's panel number (1, 3, 4 or 5). btPreviousPage3_Click
    ''' and btPreviousPage9_Click pass it to PanelView to step back.
    ''' </summary>
    Protected WithEvents hdfPage As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents lb0 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Bound to the discount types, with TypeID as the item value. The selected TypeID picks the
    ''' next panel in btNextPage1_Click and the save case in btYes_Click. Page_Load selects it again
    ''' from the saved PromotionPriceGroup row.
    ''' </summary>
    Protected WithEvents RdoPromotionDiscountType As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents btNextPage1 As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' First wizard panel, shown by PanelView for any number outside 1 to 8.
    ''' </summary>
    Protected WithEvents UsePromo As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoType_1 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtDiscountPercent As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbb0 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoType_2 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtDiscountAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbb1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoType_3 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RdoType_4 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RdoType_4_1 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtEveryAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbb2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoType_4_3 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtEveryPrice As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbb3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoIsDiscount As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtDisCountTypeAmount As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Chooses how txtDisCountTypeAmount is stored. Value 1 sends the text to PercentDiscount, and
    ''' any other value sends it to DiscountAmount.
    ''' </summary>
    Protected WithEvents ddlDisCountTypeAmount As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoOnePrice As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtOnePrice As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbb4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoIsBonus As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbb5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RdoSameProduct As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RdoOtherProduct As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents btPreviousPage3 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btNextPage3 As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Panel 2 of PanelView. It holds the detailed discount options that btYes_Click reads when
    ''' PromoType is 1.
    ''' </summary>
    Protected WithEvents UsePromoType As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents MemberGroup As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents btPreviousPage2 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btNextPage2 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    ''' <summary>
    ''' Panel 1, the member group list used when the discount type is 1.
    ''' </summary>
    Protected WithEvents UseMember As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lb3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents StaffRole As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents btPreviousPage6 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btNextPage6 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    ''' <summary>
    ''' Panel 3, the staff role list used for discount type 3.
    ''' </summary>
    Protected WithEvents UseStaff As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Coupon As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents btPreviousPage7 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btNextPage7 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RequiredFieldValidator3 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    ''' <summary>
    ''' Panel 4, the coupon list used for discount type 4.
    ''' </summary>
    Protected WithEvents UseCoupon As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lb5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Voucher As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents btPreviousPage8 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btNextPage8 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RequiredFieldValidator4 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    ''' <summary>
    ''' Panel 5, the voucher list used for discount type 5.
    ''' </summary>
    Protected WithEvents UseVoucher As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lb6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb11 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Its selected value goes straight to UpdatePromotionPriceGroup as the ordering argument.
    ''' Page_Load restores 1 from DiscountFromMinPriceTOMax, and 0 for any other stored value.
    ''' </summary>
    Protected WithEvents ddlOrderingPrice As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lb12 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Source of OverPrice. Only a positive number is stored, and Page_Load shows the saved value
    ''' with two decimals.
    ''' </summary>
    Protected WithEvents txtPriceForProductMoreThan As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btPreviousPage4 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btNextPage4 As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Panel 6. It is reached from the promotion type and promotion level panels, and from No on
    ''' the confirm panel.
    ''' </summary>
    Protected WithEvents UseConditionPrice As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lb8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lb13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btNo As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btYes As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Shown only after a save commits, in place of Yes and No.
    ''' </summary>
    Protected WithEvents btClose As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Panel 7, the confirm step. Yes saves, and No returns to panel 6.
    ''' </summary>
    Protected WithEvents ConfirmData As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lb7 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Base option for PromoType 2. Its selected value is passed as the base-on argument and
    ''' restored from NPromotionBaseOn.
    ''' </summary>
    Protected WithEvents RdoNBaseON As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents lb14 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Product option for PromoType 2. It is passed as the amount-type-product argument and
    ''' restored from NPromotionAmountTypeProduct.
    ''' </summary>
    Protected WithEvents RdoNPromoAmountType As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents btPreviousPage9 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btNextPage9 As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Panel 8, used in place of panel 2 when the PromoType query value is 2.
    ''' </summary>
    Protected WithEvents PromoLevel As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' SetLanguage looks up the numbered lb labels by ID inside this form.
    ''' </summary>
    Protected WithEvents PromoLink As Global.System.Web.UI.HtmlControls.HtmlForm
#End Region

#Region "Variable Declaration"
    Private INVC As CultureInfo
    ''' <summary>
    ''' Replaced at the start of Page_Load by the connection from EstablishConnection. Every query,
    ''' command and transaction on this request runs on that connection until Page_Unload closes it.
    ''' </summary>
    Dim objCnn As New MySql.Data.MySqlClient.MySqlConnection
    ''' <summary>
    ''' Runs the List queries and the sqlExecute commands. It takes the connection and, for writes,
    ''' the open transaction.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    Dim Index As Integer = 0
    Dim Util As New POSMySQL.POSControl.UtilityFunction
    Dim getPageText As New BackOfficeClass.Configuration.DefaultText
    Dim getInfo As New BackOfficeClass.Configuration.CCategory
    Dim DateTimeUtil As New POSMySQL.GlobalFunctions.MyDateTime
    ''' <summary>
    ''' Supplies PropertyInfo, GetLangData and GetLang to Page_Load.
    ''' </summary>
    Dim getProp As New BackOfficeClass.Configuration.CPreferences
    Dim FormatDocNumber As New POSMySQL.GlobalFunctions.FormatText
    ''' <summary>
    ''' Loop counters shared by Page_Load, btYes_Click and SetLanguage. A new page object is built
    ''' for each request, so they share state only within one request.
    ''' </summary>
    Dim i, z As Integer
#End Region

    ''' <summary>
    ''' Runs on every request. The connection and language steps always run. List binding and the
    ''' restore of a saved price group run only on first load, so postbacks keep whatever the user
    ''' has changed in the controls.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Must come first, because PropertyInfo, the culture lookup, GetLang and the first-load
        ' queries below all use this connection.
        objCnn = objDB.EstablishConnection

        Dim CultureName As String
        Dim rs As DataTable
        Dim rsLang As DataTable
        Dim rsLangText As DataTable = Nothing
        Dim filename As String
        Dim LangCode As String
        Dim getFileRoot As String
        Dim RsProp As DataTable = getProp.PropertyInfo(1, objCnn)

        ' A numeric ToLangID replaces the session language before SetLanguage and the culture
        ' lookup read Session("LangID").
        If Request.QueryString("ToLangID") IsNot Nothing AndAlso IsNumeric(Request.QueryString("ToLangID")) Then
            Session("LangID") = Request.QueryString("ToLangID")
        End If

        rsLang = getProp.GetLangData(999, 2, -1, Request)
        CultureName = Util.GetCultureByLangID(Session("LangID"), objCnn)
        getFileRoot = System.IO.Path.GetFileName(Request.ServerVariables("SCRIPT_NAME"))
        filename = ""
        ' GetLang receives a key built from that file name and the ID, Order, GroupID and
        ' PriceGroupID query values. A missing query value adds an empty string after its name.
        rs = getProp.GetLang(filename, rsLangText, getFileRoot & "?ID" & Request.QueryString("ID") & "&Order=" & Request.QueryString("Order") & "&GroupID=" & Request.QueryString("GroupID") & "&PriceGroupID=" & Request.QueryString("PriceGroupID"), 0, 1, -1, Request, objCnn)
        ' Session("LangID") must be set by this point, either from an earlier request or from
        ' ToLangID above, because ToString is called on it directly.
        LangCode = "lang" & Session("LangID").ToString
        ' SetLanguage runs on every request, postbacks included, not only on first load.
        SetLanguage()

        ' Binding and restoring only here keeps postbacks from rebinding the lists. A rebind would
        ' drop the selections the user made before clicking Yes.
        If Not IsPostBack Then

            ' The first load always opens at the discount-type panel, even when a saved promotion
            ' is being edited.
            PanelView(-1)
            ' PriceGroupID comes from the LinkID query value. Val() turns a missing or non-numeric
            ' value into 0 for the two queries below.
            PriceGroupID.Value = Request.QueryString("LinkID")
            ' Copied into a hidden field, so btYes_Click reads it from the posted form rather than
            ' from the query string.
            PromoType.Value = Request.QueryString("PromoType")

            Dim rsDiscountType As New DataTable
            ' The table must carry Description and TypeID columns for the bind below. Its TypeID
            ' values are the numbers the rest of the page treats as discount types.
            rsDiscountType = ClsPromotions.ClsPromotion.GetPromotionDiscountType(objCnn, objDB)
            RdoPromotionDiscountType.DataTextField = "Description"
            RdoPromotionDiscountType.DataValueField = "TypeID"
            RdoPromotionDiscountType.DataSource = rsDiscountType
            RdoPromotionDiscountType.DataBind()

            Dim rsMember As New DataTable
            ' The rows are kept in rsMember so the restore loop below can walk them in the same
            ' order as the bound list items.
            rsMember = ClsPromotions.ClsPromotion.GetMemberGroup(objCnn, objDB)
            MemberGroup.DataValueField = "MemberGroupID"
            MemberGroup.DataTextField = "MemberGroupName"
            MemberGroup.DataSource = rsMember
            MemberGroup.DataBind()

            Dim rsStaff As New DataTable
            ' As with member groups, rsStaff is kept for the restore loop, which relies on row i
            ' matching list item i.
            rsStaff = ClsPromotions.ClsPromotion.GetStaffRole(objCnn, objDB)
            StaffRole.DataTextField = "StaffRoleName"
            StaffRole.DataValueField = "StaffRoleID"
            StaffRole.DataSource = rsStaff
            StaffRole.DataBind()

            Dim rsCoupon As New DataTable
            ' The 4 and 5 passed here line up with the coupon and voucher cases of the discount
            ' type (TypeID 4 and 5) used when restoring and saving links.
            rsCoupon = ClsPromotions.ClsPromotion.GetVoucherDetail(objCnn, objDB, 4)
            Coupon.DataTextField = "VHName"
            Coupon.DataValueField = "VoucherTypeID"
            Coupon.DataSource = rsCoupon
            Coupon.DataBind()

            Dim rsVoucher As New DataTable
            ' Voucher is bound to the same VHName and VoucherTypeID columns as Coupon, taken from
            ' the type 5 detail.
            rsVoucher = ClsPromotions.ClsPromotion.GetVoucherDetail(objCnn, objDB, 5)
            Voucher.DataTextField = "VHName"
            Voucher.DataValueField = "VoucherTypeID"
            Voucher.DataSource = rsVoucher
            Voucher.DataBind()

            Dim PromotionLink As New DataTable
            ' Only LinkID is read from these rows. Their meaning depends on the discount type
            ' restored below.
            PromotionLink = objDB.List("SELECT * FROM Promotionlink WHERE PriceGroupID=" & Val(PriceGroupID.Value), objCnn)

            ' Starts empty, and stays empty when the price group has no link rows.
            Dim LinkIDList As String = ""

            ' LinkIDList becomes a comma-wrapped list of the linked IDs. For rows 3, 7 and 12 the
            ' loop builds ",3,7,12" and the next step closes it to ",3,7,12,". Each search wraps
            ' its ID as ",7,", so 7 cannot match inside 17 or 71.
            For i = 0 To PromotionLink.Rows.Count - 1
                LinkIDList = LinkIDList & "," & PromotionLink.Rows(i)("LinkID")
            Next

            ' An empty list stays empty, so the link restore below is skipped when no links exist.
            If Trim(LinkIDList) <> "" Then
                LinkIDList = LinkIDList & ","
            Else
                LinkIDList = ""
            End If

            Dim PriceTypeTable As New DataTable

            ' Holds the saved settings for the price group. Every restore step below reads row 0
            ' of this table.
            PriceTypeTable = objDB.List("SELECT * FROM PromotionPriceGroup WHERE PriceGroupID=" & Val(PriceGroupID.Value), objCnn)

            ' Without a PromotionPriceGroup row the page keeps its defaults. Only the first row is
            ' read.
            If PriceTypeTable.Rows.Count <> 0 Then

                Dim TypeIndex As Integer

                ' The saved TypeID selects the matching radio item. If no item matches, nothing is
                ' selected.
                For TypeIndex = 0 To rsDiscountType.Rows.Count - 1

                    ' A later matching row would overwrite SelectedIndex, so with duplicate
                    ' TypeIDs the last match is the one selected.
                    If rsDiscountType.Rows(TypeIndex)("TypeID") = PriceTypeTable.Rows(0)("TypeID") Then

                        RdoPromotionDiscountType.SelectedIndex = TypeIndex

                    End If

                Next

                If LinkIDList <> "" Then

                    Dim SearchIDLink As String = ""


                    ' The TypeID cases here match the save branches: 1 member group, 3 staff role,
                    ' 4 coupon, 5 voucher. Type 2 has no link list, so nothing is restored for it.
                    Select Case PriceTypeTable.Rows(0)("TypeID")
                        Case 4
                            'Coupon

                            SearchIDLink = ""

                            For i = 0 To rsCoupon.Rows.Count - 1
                                ' List item i is selected from row i, so this relies on Coupon
                                ' having been bound from rsCoupon above with the same row order.
                                ' Rebinding or sorting the list in between would select the wrong
                                ' items.
                                SearchIDLink = "," & rsCoupon.Rows(i)("VoucherTypeID") & ","
                                If LinkIDList.IndexOf(SearchIDLink) <> -1 Then
                                    Me.Coupon.Items(i).Selected = True
                                End If
                            Next

                        Case 5
                            'Voucher

                            SearchIDLink = ""

                            ' Uses the same comma-wrapped search as the coupon case, selecting
                            ' Voucher item i from rsVoucher row i.
                            For i = 0 To rsVoucher.Rows.Count - 1
                                SearchIDLink = "," & rsVoucher.Rows(i)("VoucherTypeID") & ","
                                If LinkIDList.IndexOf(SearchIDLink) <> -1 Then
                                    Me.Voucher.Items(i).Selected = True
                                End If
                            Next

                        Case 1
                            'MemberGroup

                            SearchIDLink = ""
                            ' Member group IDs are matched the same way. For a LinkIDList of
                            ' ",3,7,", a group with ID 7 is selected and a group with ID 17 is
                            ' not.
                            For i = 0 To rsMember.Rows.Count - 1
                                SearchIDLink = "," & rsMember.Rows(i)("MemberGroupID") & ","
                                If LinkIDList.IndexOf(SearchIDLink) <> -1 Then
                                    Me.MemberGroup.Items(i).Selected = True
                                End If
                            Next

                        Case 3


                            SearchIDLink = ""
                            ' Staff roles use the same search, matched against StaffRoleID.
                            For i = 0 To rsStaff.Rows.Count - 1
                                SearchIDLink = "," & rsStaff.Rows(i)("StaffRoleID") & ","
                                If LinkIDList.IndexOf(SearchIDLink) <> -1 Then
                                    Me.StaffRole.Items(i).Selected = True
                                End If
                            Next

                    End Select

                End If

                ' The hidden field is compared as a string, so only the exact text 1 or 2 restores
                ' these options. For any other value, only the ordering and OverPrice below are
                ' restored.
                Select Case PromoType.Value

                    ' Each AmountType value maps back to the radio choice that btYes_Click derived
                    ' it from. 0 comes from RdoType_1 or RdoType_2, 100 from RdoType_3, and 1 or 2
                    ' from RdoType_4.
                    Case "1"

                        ' A plain discount (AmountType 0) is restored as percent only when the
                        ' amount is 0, and as amount only when the percent is 0. If both are zero
                        ' or both are set, neither option is checked.
                        If PriceTypeTable.Rows(0)("AmountType") = 0 Then

                            If PriceTypeTable.Rows(0)("PercentDiscount") > 0 And PriceTypeTable.Rows(0)("DiscountAmount") = 0 Then

                                RdoType_1.Checked = True
                                txtDiscountPercent.Text = PriceTypeTable.Rows(0)("PercentDiscount").ToString

                            ElseIf PriceTypeTable.Rows(0)("PercentDiscount") = 0 And PriceTypeTable.Rows(0)("DiscountAmount") > 0 Then
                                RdoType_2.Checked = True
                                ' Amounts are shown with a thousands separator and two decimals,
                                ' so 1500 appears as 1,500.00.
                                txtDiscountAmount.Text = Format(PriceTypeTable.Rows(0)("DiscountAmount"), "#,##0.00")
                            End If

                        ElseIf PriceTypeTable.Rows(0)("AmountType") = 100 Then


                            ' AmountType 100 carries no amounts, so only the radio button is
                            ' restored.
                            RdoType_3.Checked = True

                        ElseIf PriceTypeTable.Rows(0)("AmountType") = 1 Or PriceTypeTable.Rows(0)("AmountType") = 2 Then


                            RdoType_4.Checked = True

                            ' NPromotionBaseOn 1 means a product count (ProductAmount) and 2 means
                            ' a price (PriceAmount), matching PromotionBaseOn on save.
                            If PriceTypeTable.Rows(0)("NPromotionBaseOn") = 1 Then

                                RdoType_4_1.Checked = True

                                ' The stored count is put back as plain text, with no number
                                ' formatting.
                                txtEveryAmount.Text = PriceTypeTable.Rows(0)("ProductAmount")

                            ElseIf PriceTypeTable.Rows(0)("NPromotionBaseOn") = 2 Then
                                RdoType_4_3.Checked = True

                                txtEveryPrice.Text = Format(PriceTypeTable.Rows(0)("PriceAmount"), "#,##0.00")
                            End If


                            ' This test sits outside the NPromotionBaseOn test, so the product
                            ' option is restored even when the base option is neither 1 nor 2.
                            If PriceTypeTable.Rows(0)("NPromotionAmountTypeProduct") = 1 Then
                                RdoSameProduct.Checked = True
                            ElseIf PriceTypeTable.Rows(0)("NPromotionAmountTypeProduct") = 2 Then
                                RdoOtherProduct.Checked = True
                            End If

                            ' With AmountType 1, PriceType 0 means a discount and PriceType 1
                            ' means a single price.
                            If PriceTypeTable.Rows(0)("AmountType") = 1 And PriceTypeTable.Rows(0)("PriceType") = 0 Then
                                RdoIsDiscount.Checked = True
                                If PriceTypeTable.Rows(0)("PercentDiscount") > 0 And PriceTypeTable.Rows(0)("DiscountAmount") = 0 Then
                                    ' Value 1 is the percent choice. It matches the save rule that
                                    ' sends the text to PercentDiscount when the dropdown value is
                                    ' 1.
                                    Me.ddlDisCountTypeAmount.SelectedValue = 1
                                    txtDisCountTypeAmount.Text = PriceTypeTable.Rows(0)("PercentDiscount").ToString
                                ElseIf PriceTypeTable.Rows(0)("PercentDiscount") = 0 And PriceTypeTable.Rows(0)("DiscountAmount") > 0 Then
                                    ' Value 0 is the amount choice. The save code treats any value
                                    ' other than 1 as an amount.
                                    Me.ddlDisCountTypeAmount.SelectedValue = 0
                                    txtDisCountTypeAmount.Text = Format(PriceTypeTable.Rows(0)("DiscountAmount"), "#,##0.00")
                                End If

                            ElseIf PriceTypeTable.Rows(0)("AmountType") = 1 And PriceTypeTable.Rows(0)("PriceType") = 1 Then
                                ' A single price is recognised only with AmountType 1. With
                                ' AmountType 2, both this branch and the discount branch are
                                ' skipped.
                                RdoOnePrice.Checked = True

                                txtOnePrice.Text = Format(PriceTypeTable.Rows(0)("DiscountAmount"), "#,##0.00")
                            End If

                            ' This is a separate test rather than another ElseIf, so a row with
                            ' AmountType 2 restores the bonus choice and quantity after the checks
                            ' above skip it.
                            If PriceTypeTable.Rows(0)("AmountType") = 2 Then

                                RdoIsBonus.Checked = True
                                txtAmount.Text = PriceTypeTable.Rows(0)("BonusProductAmount")
                            End If

                        End If


                    ' For PromoType 2 only the two radio lists are restored. A DBNull column
                    ' leaves its list unselected.
                    Case "2"

                        If IsDBNull(PriceTypeTable.Rows(0)("NPromotionBaseOn")) = False Then
                            ' The stored number is turned into text and selects the list item with
                            ' that value.
                            RdoNBaseON.SelectedValue = PriceTypeTable.Rows(0)("NPromotionBaseOn")
                        End If

                        If IsDBNull(PriceTypeTable.Rows(0)("NPromotionAmountTypeProduct")) = False Then
                            RdoNPromoAmountType.SelectedValue = PriceTypeTable.Rows(0)("NPromotionAmountTypeProduct")
                        End If

                End Select

                ' Any value other than 1 selects ordering 0.
                If PriceTypeTable.Rows(0)("DiscountFromMinPriceTOMax") = 1 Then
                    ' For example, a stored 1 selects the item whose value is 1, while a stored 0
                    ' or 2 selects 0.
                    Me.ddlOrderingPrice.SelectedValue = 1
                Else
                    Me.ddlOrderingPrice.SelectedValue = 0
                End If

                If IsDBNull(PriceTypeTable.Rows(0)("OverPrice")) = False Then
                    ' For example, 1234.5 is shown as 1,234.50. btYes_Click later reads this text
                    ' back through IsNumeric.
                    txtPriceForProductMoreThan.Text = Format(PriceTypeTable.Rows(0)("OverPrice"), "#,##0.00")
                End If

            End If

        End If


    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' Closes the connection opened in Page_Load once the page has rendered. This runs on every
        ' request, including postbacks that saved data.
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Every call sets the display style on all nine panels, so exactly one panel is visible
    ''' afterwards. The numbers are panel numbers: 1, 3, 4 and 5 are the selection lists matching
    ''' the discount TypeIDs, 2 is promotion type, 6 is condition price, 7 is confirm and 8 is
    ''' promotion level. Any other value, such as -1, shows the first panel.
    ''' </summary>
    Sub PanelView(ByVal panelNumber As Integer)
        ' The case labels are strings, but the integer argument is compared by value, so
        ' PanelView(4) matches Case "4". Table styles are kept across postbacks, so every case
        ' writes all nine tables. Setting only the new panel would leave the previous one visible.
        Select Case panelNumber

            Case "1" ' MemberGroup
                Me.UsePromo.Style.Add("display", "none")
                Me.UsePromoType.Style.Add("display", "none")
                ' An empty display value leaves the table shown, while none hides it.
                Me.UseMember.Style.Add("display", "")
                Me.UseStaff.Style.Add("display", "none")
                Me.UseCoupon.Style.Add("display", "none")
                Me.UseVoucher.Style.Add("display", "none")
                Me.PromoLevel.Style.Add("display", "none")
                Me.UseConditionPrice.Style.Add("display", "none")
                Me.ConfirmData.Style.Add("display", "none")
            ' Reached from Next on a selection list when PromoType is not 2, from btNextPage1 with
            ' discount type 2, and from Previous on the condition price panel.
            Case "2" ' Promotion type
                Me.UsePromo.Style.Add("display", "none")
                Me.UsePromoType.Style.Add("display", "")
                Me.UseMember.Style.Add("display", "none")
                Me.UseStaff.Style.Add("display", "none")
                Me.UseCoupon.Style.Add("display", "none")
                Me.UseVoucher.Style.Add("display", "none")
                Me.PromoLevel.Style.Add("display", "none")
                Me.UseConditionPrice.Style.Add("display", "none")
                Me.ConfirmData.Style.Add("display", "none")
            Case "3" ' StaffRole
                Me.UsePromo.Style.Add("display", "none")
                Me.UsePromoType.Style.Add("display", "none")
                Me.UseMember.Style.Add("display", "none")
                Me.UseStaff.Style.Add("display", "")
                Me.UseCoupon.Style.Add("display", "none")
                Me.UseVoucher.Style.Add("display", "none")
                Me.PromoLevel.Style.Add("display", "none")
                Me.UseConditionPrice.Style.Add("display", "none")
                Me.ConfirmData.Style.Add("display", "none")
            Case "4" ' Coupon
                Me.UsePromo.Style.Add("display", "none")
                Me.UsePromoType.Style.Add("display", "none")
                Me.UseMember.Style.Add("display", "none")
                Me.UseStaff.Style.Add("display", "none")
                Me.UseCoupon.Style.Add("display", "")
                Me.UseVoucher.Style.Add("display", "none")
                Me.PromoLevel.Style.Add("display", "none")
                Me.UseConditionPrice.Style.Add("display", "none")
                Me.ConfirmData.Style.Add("display", "none")
            Case "5" ' Voucher
                Me.UsePromo.Style.Add("display", "none")
                Me.UsePromoType.Style.Add("display", "none")
                Me.UseMember.Style.Add("display", "none")
                Me.UseStaff.Style.Add("display", "none")
                Me.UseCoupon.Style.Add("display", "none")
                Me.UseVoucher.Style.Add("display", "")
                Me.PromoLevel.Style.Add("display", "none")
                Me.UseConditionPrice.Style.Add("display", "none")
                Me.ConfirmData.Style.Add("display", "none")
            ' Reached from Next on the promotion type and promotion level panels, and from No on
            ' the confirm panel.
            Case "6" ' Condition price
                Me.UsePromo.Style.Add("display", "none")
                Me.UsePromoType.Style.Add("display", "none")
                Me.UseMember.Style.Add("display", "none")
                Me.UseStaff.Style.Add("display", "none")
                Me.UseCoupon.Style.Add("display", "none")
                Me.UseVoucher.Style.Add("display", "none")
                Me.PromoLevel.Style.Add("display", "none")
                Me.UseConditionPrice.Style.Add("display", "")
                Me.ConfirmData.Style.Add("display", "none")
            ' Only btNextPage4_Click leads here. Yes and No on this panel decide whether the save
            ' runs.
            Case "7" ' Confirm
                Me.UsePromo.Style.Add("display", "none")
                Me.UsePromoType.Style.Add("display", "none")
                Me.UseMember.Style.Add("display", "none")
                Me.UseStaff.Style.Add("display", "none")
                Me.UseCoupon.Style.Add("display", "none")
                Me.UseVoucher.Style.Add("display", "none")
                Me.PromoLevel.Style.Add("display", "none")
                Me.UseConditionPrice.Style.Add("display", "none")
                Me.ConfirmData.Style.Add("display", "")
            ' Shown instead of panel 2 whenever the PromoType query value is 2.
            Case "8" ' Promotion level
                Me.UsePromo.Style.Add("display", "none")
                Me.UsePromoType.Style.Add("display", "none")
                Me.UseMember.Style.Add("display", "none")
                Me.UseStaff.Style.Add("display", "none")
                Me.UseCoupon.Style.Add("display", "none")
                Me.UseVoucher.Style.Add("display", "none")
                Me.PromoLevel.Style.Add("display", "")
                Me.UseConditionPrice.Style.Add("display", "none")
                Me.ConfirmData.Style.Add("display", "none")

            ' Used by Page_Load on first load and by Previous on each selection list.
            Case Else ' Promotion
                Me.UsePromo.Style.Add("display", "")
                Me.UsePromoType.Style.Add("display", "none")
                Me.UseMember.Style.Add("display", "none")
                Me.UseStaff.Style.Add("display", "none")
                Me.UseCoupon.Style.Add("display", "none")
                Me.UseVoucher.Style.Add("display", "none")
                Me.PromoLevel.Style.Add("display", "none")
                Me.UseConditionPrice.Style.Add("display", "none")
                Me.ConfirmData.Style.Add("display", "none")

        End Select
    End Sub

    ''' <summary>
    ''' Saves the wizard. The outer case picks the TypeID passed to UpdatePromotionPriceGroup and
    ''' which selection list, if any, rewrites PromotionLink. For PromoType 1, each case first reads
    ''' the same controls into the local values. For example, RdoType_4 with RdoType_4_1 and text 3,
    ''' plus RdoIsBonus with text 2, gives ProductAmount 3, PromotionBaseOn 1, BonusProductAmount 2
    ''' and AmountType 2, with both discounts left at 0.
    ''' </summary>
    Protected Sub btYes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btYes.Click

        ' Every value starts at 0, so any option that is not checked is saved as 0.
        Dim PercentDiscount As Integer = 0
        Dim DiscountAmount As Decimal = 0
        Dim AmountType As Integer = 0
        Dim PromotionBaseOn As Integer = 0
        Dim NAmountType As Integer = 0
        Dim ProductAmount As Integer = 0
        Dim PriceAmount As Decimal = 0
        Dim BonusProductAmount As Integer = 0
        ' Only RdoOnePrice sets this to 1, and only the PromoType 1 calls pass it to
        ' UpdatePromotionPriceGroup.
        Dim PriceTypeID As Integer = 0
        Dim OverPrice As Decimal = 0

        ' The outer case is the discount TypeID. The inner branch is the PromoType hidden field,
        ' where 1 is the detailed discount form and 2 uses the promotion level panel.
        Select Case RdoPromotionDiscountType.SelectedValue
            ' The selected value is text compared as a number, so "1" matches the member group
            ' type. If no case matches, nothing is saved and the confirm panel keeps Yes and No.
            Case 1
                ' Any PromoType value other than 1 or 2 skips both branches and saves nothing.
                If PromoType.Value = 1 Then

                    ' Each option is tested on its own. Unchecked options leave their values at 0,
                    ' and Page_Load relies on those zeros to tell percent from amount.
                    If RdoType_1.Checked = True Then

                        If IsNumeric(txtDiscountPercent.Text) = True Then
                            ' PercentDiscount and the counts are Integers, so numeric text is rounded to a
                            ' whole number on assignment. DiscountAmount, PriceAmount and OverPrice are
                            ' Decimals. Text that is not numeric leaves the value at 0.
                            PercentDiscount = txtDiscountPercent.Text
                        End If
                    End If

                    If RdoType_2.Checked = True Then

                        If IsNumeric(txtDiscountAmount.Text) = True Then
                            ' The Decimal conversion keeps the fraction, so 12.75 is stored as
                            ' 12.75.
                            DiscountAmount = txtDiscountAmount.Text
                        End If
                    End If

                    ' RdoType_3 stores no amounts. The code 100 alone marks it, and that code also
                    ' decides which product tables are cleared after the update.
                    If RdoType_3.Checked = True Then
                        AmountType = 100
                    End If

                    ' The every-N options, the product choice, and the discount, single price or
                    ' bonus choice are read only when RdoType_4 is checked.
                    If RdoType_4.Checked = True Then

                        If RdoType_4_1.Checked = True Then
                            If IsNumeric(txtEveryAmount.Text) = True Then
                                ProductAmount = txtEveryAmount.Text
                            End If
                            ' PromotionBaseOn 1 pairs with ProductAmount (every N products) and 2 pairs
                            ' with PriceAmount (every price amount). Page_Load reads both columns back.
                            PromotionBaseOn = 1
                        End If

                        ' If RdoType_4_1 were also checked, this later block would leave
                        ' PromotionBaseOn at 2 while ProductAmount keeps its count.
                        If RdoType_4_3.Checked = True Then
                            If IsNumeric(txtEveryPrice.Text) = True Then
                                PriceAmount = txtEveryPrice.Text
                            End If
                            PromotionBaseOn = 2
                        End If

                        ' NAmountType 1 means the same product and 2 means another product. It
                        ' stays 0 when neither option is checked.
                        If RdoSameProduct.Checked = True Then
                            NAmountType = 1
                        End If

                        If RdoOtherProduct.Checked = True Then
                            NAmountType = 2
                        End If

                        ' These blocks run in order and overwrite PercentDiscount, DiscountAmount and
                        ' AmountType. If more than one of RdoIsDiscount, RdoOnePrice and RdoIsBonus
                        ' were checked, the last one decides the stored values.
                        If RdoIsDiscount.Checked = True Then

                            ' A dropdown value of 1 means percent and goes to PercentDiscount. Any other
                            ' value means amount and goes to DiscountAmount. The other field is zeroed so
                            ' that only one of percent or amount is nonzero, which is the test Page_Load
                            ' uses to restore the choice.
                            If Me.ddlDisCountTypeAmount.SelectedValue = 1 Then
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    ' Assignment to the Integer rounds halves to even, so 7.5
                                    ' becomes 8 and 6.5 becomes 6.
                                    PercentDiscount = txtDisCountTypeAmount.Text
                                End If

                                DiscountAmount = 0
                            Else
                                PercentDiscount = 0
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    DiscountAmount = txtDisCountTypeAmount.Text
                                End If

                            End If
                            ' AmountType of 1 marks the discount or single-price form of RdoType_4.
                            AmountType = 1
                        End If

                        ' A single price is stored as PriceType 1 with the price in the
                        ' discount-amount column and no percent. Page_Load restores
                        ' txtOnePrice from DiscountAmount for the same reason.
                        If RdoOnePrice.Checked = True Then
                            PercentDiscount = 0
                            PriceTypeID = 1
                            If IsNumeric(txtOnePrice.Text) = True Then
                                DiscountAmount = txtOnePrice.Text
                            End If
                            ' A single price uses AmountType 1, the same as the discount choice.
                            ' PriceTypeID 1 is what tells the two apart on reload.
                            AmountType = 1
                        End If

                        If RdoIsBonus.Checked = True Then

                            If IsNumeric(txtAmount.Text) = True Then
                                ' This is an Integer conversion, so a bonus of 2.4 is stored as 2.
                                BonusProductAmount = txtAmount.Text
                            End If
                            ' AmountType of 2 marks the bonus form. BonusProductAmount holds the bonus
                            ' quantity.
                            AmountType = 2
                        End If
                    End If

                    ' OverPrice stays 0 for text that is not numeric, for zero and for negative
                    ' input. Only a positive number is stored.
                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        ' The string is compared as a number because IsNumeric has already passed.
                        ' 150 is stored, while 0 and -5 leave OverPrice at 0.
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If


                    ' Begun on the shared connection, so every objDB call below must receive
                    ' objTran to run inside this transaction.
                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction
                    ' One Serializable transaction covers the price group update, the link rewrite
                    ' and the table cleanup. If any step throws, the rollback in the Catch also
                    ' restores the links deleted here.
                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)

                    Try

                        ' The argument after the staff ID is AmountType. Page_Load reads it back from
                        ' the AmountType column: 0 plain discount, 100
                        ' RdoType_3, 1 discount or single price, 2 bonus. Any new code must be
                        ' handled in both places.
                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 1, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), AmountType, PromotionBaseOn, NAmountType, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount, PriceTypeID)

                        ' Links are replaced, not merged. Every existing PromotionLink row for
                        ' this price group is deleted, and only the items still selected are
                        ' inserted again. An empty selection leaves the group with no links.
                        objDB.sqlExecute("DELETE FROM PromotionLink WHERE PriceGroupID=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        For i = 0 To MemberGroup.Items.Count - 1

                            If MemberGroup.Items(i).Selected = True Then

                                ' The item value is the MemberGroupID bound in Page_Load. It
                                ' becomes the LinkID that Page_Load matches on reload.
                                ClsPromotions.ClsPromotion.SetPromotionLink(objCnn, objDB, objTran, PriceGroupID.Value, MemberGroup.Items(i).Value)

                            End If

                        Next

                        ' AmountType of 100 comes only from RdoType_3. That mode clears the
                        ' bonus-product and discount rows. Every other mode clears promotionproducts
                        ' instead. Changing the codes given to AmountType changes which table is emptied.
                        If AmountType = 100 Then

                            ' Both deletes, and the delete in the other branch, run in the same
                            ' transaction. They are undone with the rest if a later step fails.
                            objDB.sqlExecute("delete from promotionbonusproduct where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                            objDB.sqlExecute("delete from promotiondiscount where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        Else

                            objDB.sqlExecute("delete from promotionproducts where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        End If

                        ' The buttons and message change only after the commit succeeds. On
                        ' failure Yes and No stay visible, so the save can be tried again.
                        objTran.Commit()
                        ' Hiding Yes prevents a second save from this panel after a commit.
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."

                    Catch ex As Exception
                        ' The rollback runs after the message is set. If the rollback itself
                        ' throws, the exception leaves this handler.
                        lb13.Text = ex.Message
                        objTran.Rollback()
                    End Try
                ElseIf PromoType.Value = 2 Then


                    ' Same OverPrice rule as the PromoType 1 branch: only a positive number is
                    ' kept.
                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If

                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction
                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    Try
                        ' For PromoType 2 the amount type is always 3. The base and product type
                        ' come from the two radio lists. The amounts and counts are still 0 here,
                        ' because only the PromoType 1 branch fills them.
                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 1, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), 3, RdoNBaseON.SelectedValue, RdoNPromoAmountType.SelectedValue, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount)
                        objDB.sqlExecute("DELETE FROM PromotionLink WHERE PriceGroupID=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        ' Same replace-all rewrite of member group links as in the PromoType 1
                        ' branch. This branch does not clear any product tables.
                        For i = 0 To MemberGroup.Items.Count - 1
                            If MemberGroup.Items(i).Selected = True Then
                                ClsPromotions.ClsPromotion.SetPromotionLink(objCnn, objDB, objTran, PriceGroupID.Value, MemberGroup.Items(i).Value)
                            End If
                        Next
                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."
                    Catch ex As Exception
                        lb13.Text = ex.Message
                        objTran.Rollback()
                    End Try
                End If
            ' Discount type 2 has no selection list. Its PromoType 1 branch reads the same
            ' controls as case 1 and differs only in the TypeID passed and in leaving
            ' PromotionLink alone.
            Case 2
                If PromoType.Value = 1 Then

                    If RdoType_1.Checked = True Then

                        If IsNumeric(txtDiscountPercent.Text) = True Then
                            PercentDiscount = txtDiscountPercent.Text
                        End If
                    End If

                    If RdoType_2.Checked = True Then

                        If IsNumeric(txtDiscountAmount.Text) = True Then
                            DiscountAmount = txtDiscountAmount.Text
                        End If
                    End If

                    If RdoType_3.Checked = True Then
                        AmountType = 100
                    End If

                    If RdoType_4.Checked = True Then

                        If RdoType_4_1.Checked = True Then
                            If IsNumeric(txtEveryAmount.Text) = True Then
                                ProductAmount = txtEveryAmount.Text
                            End If
                            PromotionBaseOn = 1
                        End If

                        If RdoType_4_3.Checked = True Then
                            If IsNumeric(txtEveryPrice.Text) = True Then
                                PriceAmount = txtEveryPrice.Text
                            End If
                            PromotionBaseOn = 2
                        End If

                        If RdoSameProduct.Checked = True Then
                            NAmountType = 1
                        End If

                        If RdoOtherProduct.Checked = True Then
                            NAmountType = 2
                        End If

                        If RdoIsDiscount.Checked = True Then

                            If Me.ddlDisCountTypeAmount.SelectedValue = 1 Then
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    PercentDiscount = txtDisCountTypeAmount.Text
                                End If

                                DiscountAmount = 0
                            Else
                                PercentDiscount = 0
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    DiscountAmount = txtDisCountTypeAmount.Text
                                End If

                            End If
                            AmountType = 1
                        End If

                        If RdoOnePrice.Checked = True Then
                            PercentDiscount = 0
                            PriceTypeID = 1
                            If IsNumeric(txtOnePrice.Text) = True Then
                                DiscountAmount = txtOnePrice.Text
                            End If
                            AmountType = 1
                        End If

                        If RdoIsBonus.Checked = True Then

                            If IsNumeric(txtAmount.Text) = True Then
                                BonusProductAmount = txtAmount.Text
                            End If
                            AmountType = 2
                        End If
                    End If

                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If


                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)


                    Try

                        ' Discount type 2 has no selection list, so PromotionLink is not touched
                        ' in this case.
                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 2, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), AmountType, PromotionBaseOn, NAmountType, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount, PriceTypeID)

                        ' The same product table cleanup as in the other cases still runs for
                        ' discount type 2.
                        If AmountType = 100 Then
                            objDB.sqlExecute("delete from promotionbonusproduct where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                            objDB.sqlExecute("delete from promotiondiscount where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        Else
                            objDB.sqlExecute("delete from promotionproducts where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        End If

                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."

                    Catch ex As Exception
                        lb13.Text = ex.Message
                        objTran.Rollback()
                    End Try
                ElseIf PromoType.Value = 2 Then

                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If
                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    Try
                        ' For discount type 2 with PromoType 2, this save updates only the price
                        ' group row. No link or product table is changed.
                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 2, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), 3, RdoNBaseON.SelectedValue, RdoNPromoAmountType.SelectedValue, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount)
                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."
                    Catch ex As Exception
                        lb13.Text = ex.Message
                        objTran.Rollback()
                    End Try
                End If
            ' Staff role case. It reads the fields the same way as case 1, passes TypeID 3, and
            ' takes its links from StaffRole.
            Case 3
                If PromoType.Value = 1 Then

                    If RdoType_1.Checked = True Then

                        If IsNumeric(txtDiscountPercent.Text) = True Then
                            PercentDiscount = txtDiscountPercent.Text
                        End If
                    End If

                    If RdoType_2.Checked = True Then

                        If IsNumeric(txtDiscountAmount.Text) = True Then
                            DiscountAmount = txtDiscountAmount.Text
                        End If
                    End If

                    If RdoType_3.Checked = True Then
                        AmountType = 100
                    End If

                    If RdoType_4.Checked = True Then

                        If RdoType_4_1.Checked = True Then
                            If IsNumeric(txtEveryAmount.Text) = True Then
                                ProductAmount = txtEveryAmount.Text
                            End If
                            PromotionBaseOn = 1
                        End If

                        If RdoType_4_3.Checked = True Then
                            If IsNumeric(txtEveryPrice.Text) = True Then
                                PriceAmount = txtEveryPrice.Text
                            End If
                            PromotionBaseOn = 2
                        End If

                        If RdoSameProduct.Checked = True Then
                            NAmountType = 1
                        End If

                        If RdoOtherProduct.Checked = True Then
                            NAmountType = 2
                        End If

                        If RdoIsDiscount.Checked = True Then

                            If Me.ddlDisCountTypeAmount.SelectedValue = 1 Then
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    PercentDiscount = txtDisCountTypeAmount.Text
                                End If

                                DiscountAmount = 0
                            Else
                                PercentDiscount = 0
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    DiscountAmount = txtDisCountTypeAmount.Text
                                End If

                            End If
                            AmountType = 1
                        End If

                        If RdoOnePrice.Checked = True Then
                            PercentDiscount = 0
                            PriceTypeID = 1
                            If IsNumeric(txtOnePrice.Text) = True Then
                                DiscountAmount = txtOnePrice.Text
                            End If
                            AmountType = 1
                        End If

                        If RdoIsBonus.Checked = True Then

                            If IsNumeric(txtAmount.Text) = True Then
                                BonusProductAmount = txtAmount.Text
                            End If
                            AmountType = 2
                        End If
                    End If

                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If


                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)


                    Try

                        ' TypeID 3 ties this row to the staff role links written next.
                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 3, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), AmountType, PromotionBaseOn, NAmountType, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount, PriceTypeID)

                        objDB.sqlExecute("DELETE FROM PromotionLink WHERE PriceGroupID=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        ' The item values are the StaffRoleID values bound in Page_Load.
                        For i = 0 To StaffRole.Items.Count - 1
                            If StaffRole.Items(i).Selected = True Then
                                ClsPromotions.ClsPromotion.SetPromotionLink(objCnn, objDB, objTran, PriceGroupID.Value, StaffRole.Items(i).Value)
                            End If
                        Next

                        If AmountType = 100 Then
                            objDB.sqlExecute("delete from promotionbonusproduct where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                            objDB.sqlExecute("delete from promotiondiscount where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        Else
                            objDB.sqlExecute("delete from promotionproducts where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        End If

                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."

                    Catch ex As Exception
                        ' This case shows the full exception text. The other cases show only the
                        ' message.
                        lb13.Text = ex.ToString
                        objTran.Rollback()
                    End Try
                ElseIf PromoType.Value = 2 Then

                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If
                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    Try
                        ' For PromoType 2 with staff roles, the row update and the staff role
                        ' links are rewritten together, with no product table cleanup.
                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 3, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), 3, RdoNBaseON.SelectedValue, RdoNPromoAmountType.SelectedValue, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount)
                        objDB.sqlExecute("DELETE FROM PromotionLink WHERE PriceGroupID=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        For i = 0 To StaffRole.Items.Count - 1
                            If StaffRole.Items(i).Selected = True Then
                                ClsPromotions.ClsPromotion.SetPromotionLink(objCnn, objDB, objTran, PriceGroupID.Value, StaffRole.Items(i).Value)
                            End If
                        Next
                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."
                    Catch ex As Exception
                        lb13.Text = ex.ToString
                        objTran.Rollback()
                    End Try
                End If
            ' Coupon case. It reads the fields the same way as case 1, passes TypeID 4, and takes
            ' its links from Coupon.
            Case 4
                If PromoType.Value = 1 Then

                    If RdoType_1.Checked = True Then

                        If IsNumeric(txtDiscountPercent.Text) = True Then
                            PercentDiscount = txtDiscountPercent.Text
                        End If
                    End If

                    If RdoType_2.Checked = True Then

                        If IsNumeric(txtDiscountAmount.Text) = True Then
                            DiscountAmount = txtDiscountAmount.Text
                        End If
                    End If

                    If RdoType_3.Checked = True Then
                        AmountType = 100
                    End If

                    If RdoType_4.Checked = True Then

                        If RdoType_4_1.Checked = True Then
                            If IsNumeric(txtEveryAmount.Text) = True Then
                                ProductAmount = txtEveryAmount.Text
                            End If
                            PromotionBaseOn = 1
                        End If

                        If RdoType_4_3.Checked = True Then
                            If IsNumeric(txtEveryPrice.Text) = True Then
                                PriceAmount = txtEveryPrice.Text
                            End If
                            PromotionBaseOn = 2
                        End If

                        If RdoSameProduct.Checked = True Then
                            NAmountType = 1
                        End If

                        If RdoOtherProduct.Checked = True Then
                            NAmountType = 2
                        End If

                        If RdoIsDiscount.Checked = True Then

                            If Me.ddlDisCountTypeAmount.SelectedValue = 1 Then
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    PercentDiscount = txtDisCountTypeAmount.Text
                                End If

                                DiscountAmount = 0
                            Else
                                PercentDiscount = 0
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    DiscountAmount = txtDisCountTypeAmount.Text
                                End If

                            End If
                            AmountType = 1
                        End If

                        If RdoOnePrice.Checked = True Then
                            PercentDiscount = 0
                            PriceTypeID = 1
                            If IsNumeric(txtOnePrice.Text) = True Then
                                DiscountAmount = txtOnePrice.Text
                            End If
                            AmountType = 1
                        End If

                        If RdoIsBonus.Checked = True Then

                            If IsNumeric(txtAmount.Text) = True Then
                                BonusProductAmount = txtAmount.Text
                            End If
                            AmountType = 2
                        End If
                    End If

                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If

                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)


                    Try

                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 4, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), AmountType, PromotionBaseOn, NAmountType, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount, PriceTypeID)

                        objDB.sqlExecute("DELETE FROM PromotionLink WHERE PriceGroupID=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        ' The item values are the VoucherTypeID values bound from the type 4
                        ' detail, so the stored LinkIDs are voucher type IDs.
                        For i = 0 To Coupon.Items.Count - 1

                            If Coupon.Items(i).Selected = True Then

                                ClsPromotions.ClsPromotion.SetPromotionLink(objCnn, objDB, objTran, PriceGroupID.Value, Coupon.Items(i).Value)

                            End If

                        Next

                        If AmountType = 100 Then

                            objDB.sqlExecute("delete from promotionbonusproduct where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                            objDB.sqlExecute("delete from promotiondiscount where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        Else

                            objDB.sqlExecute("delete from promotionproducts where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        End If


                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."

                    Catch ex As Exception
                        lb13.Text = ex.Message
                        objTran.Rollback()
                    End Try
                ElseIf PromoType.Value = 2 Then

                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If
                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    Try
                        ' Coupon links are rewritten in the same transaction as the row update,
                        ' replacing every earlier link.
                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 4, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), 3, RdoNBaseON.SelectedValue, RdoNPromoAmountType.SelectedValue, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount)
                        objDB.sqlExecute("DELETE FROM PromotionLink WHERE PriceGroupID=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        For i = 0 To Coupon.Items.Count - 1
                            If Coupon.Items(i).Selected = True Then
                                ClsPromotions.ClsPromotion.SetPromotionLink(objCnn, objDB, objTran, PriceGroupID.Value, Coupon.Items(i).Value)
                            End If
                        Next
                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."
                    Catch ex As Exception
                        lb13.Text = ex.Message
                        objTran.Rollback()
                    End Try
                End If
            ' Voucher case. It reads the fields the same way as case 1, passes TypeID 5, and takes
            ' its links from Voucher.
            Case 5
                If PromoType.Value = 1 Then

                    If RdoType_1.Checked = True Then

                        If IsNumeric(txtDiscountPercent.Text) = True Then
                            PercentDiscount = txtDiscountPercent.Text
                        End If
                    End If

                    If RdoType_2.Checked = True Then

                        If IsNumeric(txtDiscountAmount.Text) = True Then
                            DiscountAmount = txtDiscountAmount.Text
                        End If
                    End If

                    If RdoType_3.Checked = True Then
                        AmountType = 100
                    End If

                    If RdoType_4.Checked = True Then

                        If RdoType_4_1.Checked = True Then
                            If IsNumeric(txtEveryAmount.Text) = True Then
                                ProductAmount = txtEveryAmount.Text
                            End If
                            PromotionBaseOn = 1
                        End If

                        If RdoType_4_3.Checked = True Then
                            If IsNumeric(txtEveryPrice.Text) = True Then
                                PriceAmount = txtEveryPrice.Text
                            End If
                            PromotionBaseOn = 2
                        End If

                        If RdoSameProduct.Checked = True Then
                            NAmountType = 1
                        End If

                        If RdoOtherProduct.Checked = True Then
                            NAmountType = 2
                        End If

                        If RdoIsDiscount.Checked = True Then

                            If Me.ddlDisCountTypeAmount.SelectedValue = 1 Then
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    PercentDiscount = txtDisCountTypeAmount.Text
                                End If

                                DiscountAmount = 0
                            Else
                                PercentDiscount = 0
                                If IsNumeric(txtDisCountTypeAmount.Text) = True Then
                                    DiscountAmount = txtDisCountTypeAmount.Text
                                End If

                            End If
                            AmountType = 1
                        End If

                        If RdoOnePrice.Checked = True Then
                            PercentDiscount = 0
                            PriceTypeID = 1
                            If IsNumeric(txtOnePrice.Text) = True Then
                                DiscountAmount = txtOnePrice.Text
                            End If
                            AmountType = 1
                        End If

                        If RdoIsBonus.Checked = True Then

                            If IsNumeric(txtAmount.Text) = True Then
                                BonusProductAmount = txtAmount.Text
                            End If
                            AmountType = 2
                        End If
                    End If

                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If

                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)


                    Try

                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 5, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), AmountType, PromotionBaseOn, NAmountType, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount, PriceTypeID)

                        objDB.sqlExecute("DELETE FROM PromotionLink WHERE PriceGroupID=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        ' The item values are VoucherTypeID values bound from the type 5 detail.
                        ' Page_Load matches them back against the same column.
                        For i = 0 To Voucher.Items.Count - 1

                            If Voucher.Items(i).Selected = True Then

                                ClsPromotions.ClsPromotion.SetPromotionLink(objCnn, objDB, objTran, PriceGroupID.Value, Voucher.Items(i).Value)

                            End If

                        Next

                        If AmountType = 100 Then

                            objDB.sqlExecute("delete from promotionbonusproduct where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)
                            objDB.sqlExecute("delete from promotiondiscount where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        Else

                            objDB.sqlExecute("delete from promotionproducts where pricegroupid=" & CInt(PriceGroupID.Value), objCnn, objTran)

                        End If


                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."

                    Catch ex As Exception
                        lb13.Text = ex.Message
                        objTran.Rollback()
                    End Try
                ElseIf PromoType.Value = 2 Then

                    If IsNumeric(txtPriceForProductMoreThan.Text) = False Then
                        OverPrice = 0
                    Else
                        If (txtPriceForProductMoreThan.Text > 0) Then
                            OverPrice = txtPriceForProductMoreThan.Text
                        End If
                    End If
                    Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

                    objTran = objCnn.BeginTransaction(System.Data.IsolationLevel.Serializable)
                    Try
                        ' Voucher links for PromoType 2 are rewritten together with the row
                        ' update. No product table is cleared in this branch.
                        ClsPromotions.ClsPromotion.UpdatePromotionPriceGroup(objCnn, objDB, objTran, PriceGroupID.Value, 5, PercentDiscount, DiscountAmount, OverPrice, Session("StaffID"), 3, RdoNBaseON.SelectedValue, RdoNPromoAmountType.SelectedValue, Me.ddlOrderingPrice.SelectedValue, ProductAmount, PriceAmount, BonusProductAmount)
                        objDB.sqlExecute("DELETE FROM PromotionLink WHERE PriceGroupID=" & CInt(PriceGroupID.Value), objCnn, objTran)
                        For i = 0 To Voucher.Items.Count - 1
                            If Voucher.Items(i).Selected = True Then
                                ClsPromotions.ClsPromotion.SetPromotionLink(objCnn, objDB, objTran, PriceGroupID.Value, Voucher.Items(i).Value)
                            End If
                        Next
                        objTran.Commit()
                        btNo.Visible = False
                        btYes.Visible = False
                        btClose.Visible = True
                        lb13.Text = "Save data successfully."
                    Catch ex As Exception
                        lb13.Text = ex.Message
                        objTran.Rollback()
                    End Try
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Next on the first panel. It moves to the panel for the chosen discount type. No data is
    ''' written until Yes on the confirm panel.
    ''' </summary>
    Protected Sub btNextPage1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNextPage1.Click

        ' Navigation reads PromoType from the query string on every postback, but btYes_Click
        ' reads the PromoType hidden field copied on first load. Both have to carry the same
        ' value.
        If Request.QueryString("PromoType") = 2 Then
            ' With PromoType 2, discount type 2 goes straight to the promotion level panel (8).
            ' Every other type goes to the panel whose number equals its TypeID.
            If RdoPromotionDiscountType.SelectedValue = 2 Then
                PanelView(8)
            Else
                ' The TypeID is used as the panel number: 1 member group, 3 staff role, 4 coupon,
                ' 5 voucher.
                PanelView(RdoPromotionDiscountType.SelectedValue)
            End If
        Else
            ' Without PromoType 2, discount type 2 lands on panel 2, the promotion type panel,
            ' because it has no list to choose from.
            PanelView(RdoPromotionDiscountType.SelectedValue)
        End If

        ' A value of 0 makes Previous on the next panel return to the first panel, because this
        ' path skips the selection lists.
        hdfPage.Value = 0

    End Sub

    ''' <summary>
    ''' Previous on the promotion type panel.
    ''' </summary>
    Protected Sub btPreviousPage3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btPreviousPage3.Click

        ' hdfPage holds the selection panel that led here (1 member, 3 staff, 4 coupon, 5
        ' voucher). A value of 0 means the first panel, which is also where discount type 2 comes
        ' from.
        If hdfPage.Value <> 0 Then
            ' The hidden field's text is converted to the panel number. For example, "4" shows the
            ' coupon panel again with its selections intact.
            PanelView(hdfPage.Value)
            Exit Sub
        End If
        PanelView(-1)
    End Sub

    ''' <summary>
    ''' Next on the promotion type panel leads to the condition price panel.
    ''' </summary>
    Protected Sub btNextPage3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNextPage3.Click

        PanelView(6)

    End Sub

    ''' <summary>
    ''' This returns to the promotion type panel (2) or the promotion level panel (8), whichever
    ''' came before condition price for this PromoType.
    ''' </summary>
    Protected Sub btPreviousPage4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btPreviousPage4.Click
        If Request.QueryString("PromoType") = 2 Then
            PanelView(8)
        Else
            PanelView(2)
        End If
    End Sub

    ''' <summary>
    ''' No on the confirm panel returns to condition price, and nothing is saved.
    ''' </summary>
    Protected Sub btNo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNo.Click

        PanelView(6)

    End Sub

    ''' <summary>
    ''' Next on the condition price panel opens the confirm panel. Nothing is saved until Yes.
    ''' </summary>
    Protected Sub btNextPage4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNextPage4.Click
        PanelView(7)
    End Sub

    ''' <summary>
    ''' Previous on the member group panel returns to the first panel. The list keeps its selections
    ''' across the postback.
    ''' </summary>
    Protected Sub btPreviousPage2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btPreviousPage2.Click
        PanelView(-1)
    End Sub

    ''' <summary>
    ''' Next on the member group panel. The panel that follows depends on the PromoType query value,
    ''' as in btNextPage1_Click.
    ''' </summary>
    Protected Sub btNextPage2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNextPage2.Click
        If Request.QueryString("PromoType") = 2 Then
            PanelView(8)
        Else
            PanelView(2)
        End If
        ' The number recorded here lets Previous on the next panel return to this selection list.
        hdfPage.Value = 1
    End Sub

    ''' <summary>
    ''' Previous on the staff role panel returns to the first panel.
    ''' </summary>
    Protected Sub btPreviousPage6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btPreviousPage6.Click
        PanelView(-1)
    End Sub


    ''' <summary>
    ''' Next on the staff role panel. It records 3, so Previous on the following panel returns here.
    ''' </summary>
    Protected Sub btNextPage6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNextPage6.Click
        If Request.QueryString("PromoType") = 2 Then
            PanelView(8)
        Else
            PanelView(2)
        End If
        hdfPage.Value = 3
    End Sub

    ''' <summary>
    ''' Previous on the coupon panel returns to the first panel.
    ''' </summary>
    Protected Sub btPreviousPage7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btPreviousPage7.Click
        PanelView(-1)
    End Sub

    ''' <summary>
    ''' Next on the coupon panel. It records 4 in hdfPage.
    ''' </summary>
    Protected Sub btNextPage7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNextPage7.Click
        If Request.QueryString("PromoType") = 2 Then
            PanelView(8)
        Else
            PanelView(2)
        End If
        hdfPage.Value = 4
    End Sub

    ''' <summary>
    ''' Previous on the voucher panel returns to the first panel.
    ''' </summary>
    Protected Sub btPreviousPage8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btPreviousPage8.Click
        PanelView(-1)
    End Sub

    ''' <summary>
    ''' Next on the voucher panel. It records 5 in hdfPage.
    ''' </summary>
    Protected Sub btNextPage8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNextPage8.Click

        If Request.QueryString("PromoType") = 2 Then
            PanelView(8)
        Else
            PanelView(2)
        End If

        hdfPage.Value = 5

    End Sub

    ''' <summary>
    ''' Previous on the promotion level panel, using the same hdfPage rule as btPreviousPage3_Click.
    ''' For example, hdfPage 3 shows the staff role panel, while 0 after discount type 2 shows the
    ''' first panel.
    ''' </summary>
    Protected Sub btPreviousPage9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btPreviousPage9.Click
        If hdfPage.Value <> 0 Then
            PanelView(hdfPage.Value)
            Exit Sub
        End If
        PanelView(-1)
    End Sub

    ''' <summary>
    ''' Next on the promotion level panel goes to condition price, as Next on the promotion type
    ''' panel does.
    ''' </summary>
    Protected Sub btNextPage9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btNextPage9.Click
        PanelView(6)
    End Sub

    ''' <summary>
    ''' Sets the visible texts for the session language from Language02.xml in the Resources folder.
    ''' Page_Load calls it on every request. It reads four lists from ListLangInfo and assigns
    ''' entries by fixed position. It writes only control texts, never item values, so the values
    ''' that btYes_Click and Page_Load rely on stay unchanged.
    ''' </summary>
    Sub SetLanguage()
        Dim files As String
        Dim lang As String
        Dim listOFLang As New List(Of pRoMiSeLanguage.Language_Data)
        Dim allCtrl As Label
        Dim langData As String
        ' If any list is shorter than the indexes used, the exception is swallowed here. The
        ' controls after that point keep the text from the markup.
        Try

            files = "Language02.xml"
            ' The file path is built from the application's physical root, then the Resources
            ' folder, then the file name.
            lang = Request.PhysicalApplicationPath
            lang &= "\Resources\"
            lang &= files
            ' Every list takes its language from Session("LangID"), which Page_Load may have just
            ' replaced from ToLangID.
            listOFLang = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10003, 1, -1, Session("LangID"), lang)

            ' Labels are looked up as "lb0", "lb1" and so on by list position, so entry z of the
            ' language list must belong to label lbz. A missing control throws inside the inner
            ' Try, and that entry is skipped.
            For z = 0 To listOFLang.Count - 1
                ' The assignment to a Label variable happens outside the inner Try, so every
                ' control named lb plus a number must be a Label. Otherwise the cast fails and the
                ' outer Catch ends the whole method. With 16 entries the loop tries lb0 to lb15,
                ' and a missing lb15 is skipped.
                allCtrl = Me.PromoLink.FindControl("lb" & z)
                Try
                    langData = listOFLang.Item(z).Lang

                    allCtrl.Text = langData

                Catch ex As Exception

                End Try

            Next

            ' The fixed item indexes tie each control to a position in the language list. Entries
            ' 8 and 9 label both the radio buttons and RdoNPromoAmountType.
            listOFLang = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 1, -1, Session("LangID"), lang)
            ' Entry 0 of this list is not read here. The radio texts start at entry 1.
            RdoType_3.Text = listOFLang.Item(1).Lang
            RdoType_4.Text = listOFLang.Item(2).Lang
            RdoType_4_1.Text = listOFLang.Item(3).Lang
            RdoType_4_3.Text = listOFLang.Item(4).Lang
            RdoIsDiscount.Text = listOFLang.Item(5).Lang
            RdoOnePrice.Text = listOFLang.Item(6).Lang
            RdoIsBonus.Text = listOFLang.Item(7).Lang
            RdoSameProduct.Text = listOFLang.Item(8).Lang
            RdoOtherProduct.Text = listOFLang.Item(9).Lang
            RdoNPromoAmountType.Items(0).Text = listOFLang.Item(8).Lang
            RdoNPromoAmountType.Items(1).Text = listOFLang.Item(9).Lang

            ' Several controls share the same entries: item 1 labels lbb1, lbb3, lbb4 and the
            ' second RdoNBaseON option, and item 2 labels lbb2, lbb5 and the first RdoNBaseON
            ' option.
            listOFLang = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(3, 1, -1, Session("LangID"), lang)
            lbb0.Text = listOFLang.Item(0).Lang
            lbb1.Text = listOFLang.Item(1).Lang
            lbb2.Text = listOFLang.Item(2).Lang
            lbb3.Text = listOFLang.Item(1).Lang
            ' Dropdown item 0 gets entry 0 and item 1 gets entry 1. On save, only the item values,
            ' not these texts, decide between percent and amount.
            ddlDisCountTypeAmount.Items(0).Text = listOFLang.Item(0).Lang
            ddlDisCountTypeAmount.Items(1).Text = listOFLang.Item(1).Lang
            lbb4.Text = listOFLang.Item(1).Lang
            lbb5.Text = listOFLang.Item(2).Lang
            ' The base-on list shows entry 2 first and entry 1 second, the reverse of the list
            ' order.
            RdoNBaseON.Items(0).Text = listOFLang.Item(2).Lang
            RdoNBaseON.Items(1).Text = listOFLang.Item(1).Lang

            listOFLang = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10004, 2, -1, Session("LangID"), lang)

            ' The ordering dropdown takes its two texts from a separate list. Only the texts
            ' change, so the values saved and restored by Page_Load stay as they are.
            ddlOrderingPrice.Items(0).Text = listOFLang.Item(0).Lang
            ddlOrderingPrice.Items(1).Text = listOFLang.Item(1).Lang

        Catch ex As Exception

        End Try

    End Sub
End Class
