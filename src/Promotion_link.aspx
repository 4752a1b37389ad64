<%@ Page AutoEventWireup="false" Inherits="Promotions_Promotion_link" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Promotion link</title>
</head>
<body>
    <form id="PromoLink" runat="server">
        <input type="hidden" id="PriceGroupID" runat="server" />
        <input type="hidden" id="PromoType" runat="server" />
        <asp:HiddenField ID="hdfPage" runat="server" Value="0" />

        <table id="UsePromo" runat="server">
            <tr><td><asp:Label ID="lb0" runat="server" Text="Use this promotion for" /></td></tr>
            <tr><td><asp:RadioButtonList ID="RdoPromotionDiscountType" runat="server" /></td></tr>
            <tr><td><asp:Button ID="btNextPage1" runat="server" Text="Next" /></td></tr>
        </table>

        <table id="UsePromoType" runat="server">
            <tr><td colspan="2"><asp:Label ID="lb1" runat="server" Text="Promotion type" /></td></tr>
            <tr><td><asp:RadioButton ID="RdoType_1" runat="server" GroupName="TypeGroup" Text="Discount percent" /></td>
                <td><asp:TextBox ID="txtDiscountPercent" runat="server" /> <asp:Label ID="lbb0" runat="server" Text="%" /></td></tr>
            <tr><td><asp:RadioButton ID="RdoType_2" runat="server" GroupName="TypeGroup" Text="Discount amount" /></td>
                <td><asp:TextBox ID="txtDiscountAmount" runat="server" /> <asp:Label ID="lbb1" runat="server" Text="Baht" /></td></tr>
            <tr><td colspan="2"><asp:RadioButton ID="RdoType_3" runat="server" GroupName="TypeGroup" Text="Discount set for each product" /></td></tr>
            <tr><td colspan="2"><asp:RadioButton ID="RdoType_4" runat="server" GroupName="TypeGroup" Text="Buy and get" /></td></tr>
            <tr><td><asp:RadioButton ID="RdoType_4_1" runat="server" GroupName="BaseOn" Text="Every number of pieces" /></td>
                <td><asp:TextBox ID="txtEveryAmount" runat="server" /> <asp:Label ID="lbb2" runat="server" Text="Pieces" /></td></tr>
            <tr><td><asp:RadioButton ID="RdoType_4_3" runat="server" GroupName="BaseOn" Text="Every price amount" /></td>
                <td><asp:TextBox ID="txtEveryPrice" runat="server" /> <asp:Label ID="lbb3" runat="server" Text="Baht" /></td></tr>
            <tr><td colspan="2"><asp:Label ID="lb9" runat="server" Text="The customer gets" /></td></tr>
            <tr><td><asp:RadioButton ID="RdoIsDiscount" runat="server" GroupName="GetType" Text="Discount" /></td>
                <td><asp:TextBox ID="txtDisCountTypeAmount" runat="server" />
                    <asp:DropDownList ID="ddlDisCountTypeAmount" runat="server">
                        <asp:ListItem Value="1" Text="%" />
                        <asp:ListItem Value="0" Text="Baht" />
                    </asp:DropDownList></td></tr>
            <tr><td><asp:RadioButton ID="RdoOnePrice" runat="server" GroupName="GetType" Text="Single price" /></td>
                <td><asp:TextBox ID="txtOnePrice" runat="server" /> <asp:Label ID="lbb4" runat="server" Text="Baht" /></td></tr>
            <tr><td><asp:RadioButton ID="RdoIsBonus" runat="server" GroupName="GetType" Text="Bonus product" /></td>
                <td><asp:TextBox ID="txtAmount" runat="server" /> <asp:Label ID="lbb5" runat="server" Text="Pieces" /></td></tr>
            <tr><td colspan="2"><asp:Label ID="lb10" runat="server" Text="Bonus product is" /></td></tr>
            <tr><td colspan="2"><asp:RadioButton ID="RdoSameProduct" runat="server" GroupName="BonusProduct" Text="Same product" />
                <asp:RadioButton ID="RdoOtherProduct" runat="server" GroupName="BonusProduct" Text="Other product" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="btPreviousPage3" runat="server" Text="Previous" />
                <asp:Button ID="btNextPage3" runat="server" Text="Next" /></td></tr>
        </table>

        <table id="UseMember" runat="server">
            <tr><td><asp:Label ID="lb2" runat="server" Text="Member groups" /></td></tr>
            <tr><td><asp:ListBox ID="MemberGroup" runat="server" SelectionMode="Multiple" Rows="6" /></td></tr>
            <tr><td><asp:Button ID="btPreviousPage2" runat="server" Text="Previous" />
                <asp:Button ID="btNextPage2" runat="server" Text="Next" ValidationGroup="Member" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="MemberGroup" ValidationGroup="Member" ErrorMessage="Please select a member group." /></td></tr>
        </table>

        <table id="UseStaff" runat="server">
            <tr><td><asp:Label ID="lb3" runat="server" Text="Staff roles" /></td></tr>
            <tr><td><asp:ListBox ID="StaffRole" runat="server" SelectionMode="Multiple" Rows="6" /></td></tr>
            <tr><td><asp:Button ID="btPreviousPage6" runat="server" Text="Previous" />
                <asp:Button ID="btNextPage6" runat="server" Text="Next" ValidationGroup="Staff" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="StaffRole" ValidationGroup="Staff" ErrorMessage="Please select a staff role." /></td></tr>
        </table>

        <table id="UseCoupon" runat="server">
            <tr><td><asp:Label ID="lb4" runat="server" Text="Coupons" /></td></tr>
            <tr><td><asp:ListBox ID="Coupon" runat="server" SelectionMode="Multiple" Rows="6" /></td></tr>
            <tr><td><asp:Button ID="btPreviousPage7" runat="server" Text="Previous" />
                <asp:Button ID="btNextPage7" runat="server" Text="Next" ValidationGroup="Coupon" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="Coupon" ValidationGroup="Coupon" ErrorMessage="Please select a coupon." /></td></tr>
        </table>

        <table id="UseVoucher" runat="server">
            <tr><td><asp:Label ID="lb5" runat="server" Text="Vouchers" /></td></tr>
            <tr><td><asp:ListBox ID="Voucher" runat="server" SelectionMode="Multiple" Rows="6" /></td></tr>
            <tr><td><asp:Button ID="btPreviousPage8" runat="server" Text="Previous" />
                <asp:Button ID="btNextPage8" runat="server" Text="Next" ValidationGroup="Voucher" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator4" runat="server" ControlToValidate="Voucher" ValidationGroup="Voucher" ErrorMessage="Please select a voucher." /></td></tr>
        </table>

        <table id="UseConditionPrice" runat="server">
            <tr><td colspan="2"><asp:Label ID="lb6" runat="server" Text="Condition price" /></td></tr>
            <tr><td><asp:Label ID="lb11" runat="server" Text="Order of discount" /></td>
                <td><asp:DropDownList ID="ddlOrderingPrice" runat="server">
                        <asp:ListItem Value="0" Text="From the highest price to the lowest" />
                        <asp:ListItem Value="1" Text="From the lowest price to the highest" />
                    </asp:DropDownList></td></tr>
            <tr><td><asp:Label ID="lb12" runat="server" Text="Only for products with a price over" /></td>
                <td><asp:TextBox ID="txtPriceForProductMoreThan" runat="server" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="btPreviousPage4" runat="server" Text="Previous" />
                <asp:Button ID="btNextPage4" runat="server" Text="Next" /></td></tr>
        </table>

        <table id="ConfirmData" runat="server">
            <tr><td><asp:Label ID="lb8" runat="server" Text="Confirm" /></td></tr>
            <tr><td><asp:Label ID="lb13" runat="server" Text="Do you want to save this promotion?" /></td></tr>
            <tr><td><asp:Button ID="btNo" runat="server" Text="No" />
                <asp:Button ID="btYes" runat="server" Text="Yes" />
                <asp:Button ID="btClose" runat="server" Text="Close" Visible="false" OnClientClick="window.close(); return false;" /></td></tr>
        </table>

        <table id="PromoLevel" runat="server">
            <tr><td><asp:Label ID="lb7" runat="server" Text="Promotion level based on" /></td></tr>
            <tr><td><asp:RadioButtonList ID="RdoNBaseON" runat="server">
                    <asp:ListItem Value="1" Text="Pieces" />
                    <asp:ListItem Value="2" Text="Baht" />
                </asp:RadioButtonList></td></tr>
            <tr><td><asp:Label ID="lb14" runat="server" Text="Bonus product is" /></td></tr>
            <tr><td><asp:RadioButtonList ID="RdoNPromoAmountType" runat="server">
                    <asp:ListItem Value="1" Text="Same product" />
                    <asp:ListItem Value="2" Text="Other product" />
                </asp:RadioButtonList></td></tr>
            <tr><td><asp:Button ID="btPreviousPage9" runat="server" Text="Previous" />
                <asp:Button ID="btNextPage9" runat="server" Text="Next" /></td></tr>
        </table>
    </form>
</body>
</html>
