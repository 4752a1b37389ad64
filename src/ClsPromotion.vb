Namespace ClsPromotions

    Public Class ClsPromotion

        ''' <summary>
        ''' Rows come back ordered by TypeID, so a list bound to them shows the types in the same
        ''' order on every request. The tests rely on this: TypeID 3, the third row, is the radio
        ''' button with index 2.
        ''' </summary>
        Public Shared Function GetPromotionDiscountType(ByVal objCnn As MySqlConnection, ByVal objDB As POSMySQL.POSControl.CDBUtil) As DataTable
            Return objDB.List("SELECT TypeID, Description FROM PromotionDiscountType ORDER BY TypeID", objCnn)
        End Function

        ''' <summary>
        ''' Runs on the given connection without a transaction. When no member group exists, the
        ''' result is an empty table, not Nothing.
        ''' </summary>
        Public Shared Function GetMemberGroup(ByVal objCnn As MySqlConnection, ByVal objDB As POSMySQL.POSControl.CDBUtil) As DataTable
            Return objDB.List("SELECT MemberGroupID, MemberGroupName FROM MemberGroup ORDER BY MemberGroupID", objCnn)
        End Function

        Public Shared Function GetStaffRole(ByVal objCnn As MySqlConnection, ByVal objDB As POSMySQL.POSControl.CDBUtil) As DataTable
            Return objDB.List("SELECT StaffRoleID, StaffRoleName FROM StaffRole ORDER BY StaffRoleID", objCnn)
        End Function

        ''' <summary>
        ''' The coupons (TypeID 4) or vouchers (TypeID 5).
        ''' </summary>
        Public Shared Function GetVoucherDetail(ByVal objCnn As MySqlConnection, ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal TypeID As Integer) As DataTable
            ' TypeID is bound as a parameter and picks which voucher types are listed. A TypeID
            ' with no VoucherType rows gives an empty table.
            Return objDB.List("SELECT VoucherTypeID, VHName FROM VoucherType WHERE TypeID=@TypeID ORDER BY VoucherTypeID", objCnn, New MySqlParameter("@TypeID", TypeID))
        End Function

        ''' <summary>
        ''' Stores the discount settings of one price group. OverPrice is stored only when it is
        ''' positive, otherwise it is left empty.
        ''' </summary>
        Public Shared Sub UpdatePromotionPriceGroup(ByVal objCnn As MySqlConnection, ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objTran As MySqlTransaction, ByVal PriceGroupID As Integer, ByVal TypeID As Integer, ByVal PercentDiscount As Integer, ByVal DiscountAmount As Decimal, ByVal OverPrice As Decimal, ByVal StaffID As Integer, ByVal AmountType As Integer, ByVal NPromotionBaseOn As Integer, ByVal NPromotionAmountTypeProduct As Integer, ByVal DiscountFromMinPriceTOMax As Integer, ByVal ProductAmount As Integer, ByVal PriceAmount As Decimal, ByVal BonusProductAmount As Integer, Optional ByVal PriceType As Integer = 0)
            ' DBNull.Value makes the parameter write SQL NULL, which is how a non-positive
            ' OverPrice is stored empty. For example, 250.5 is written as is, while 0 or -5 leaves
            ' the column NULL.
            Dim OverPriceValue As Object = DBNull.Value
            If OverPrice > 0 Then
                OverPriceValue = OverPrice
            End If
            ' Every listed column is overwritten on each call, including PriceType, which is 0
            ' when the caller leaves it out. The row is matched by PriceGroupID alone, so an
            ' unknown id updates nothing and inserts nothing. The affected-row count returned by
            ' sqlExecute is not looked at.
            objDB.sqlExecute("UPDATE PromotionPriceGroup SET TypeID=@TypeID, PercentDiscount=@PercentDiscount, DiscountAmount=@DiscountAmount, OverPrice=@OverPrice, " & _
                "UpdateStaffID=@StaffID, AmountType=@AmountType, NPromotionBaseOn=@NPromotionBaseOn, NPromotionAmountTypeProduct=@NPromotionAmountTypeProduct, " & _
                "DiscountFromMinPriceTOMax=@DiscountFromMinPriceTOMax, ProductAmount=@ProductAmount, PriceAmount=@PriceAmount, BonusProductAmount=@BonusProductAmount, " & _
                "PriceType=@PriceType WHERE PriceGroupID=@PriceGroupID", objCnn, objTran, _
                New MySqlParameter("@TypeID", TypeID), New MySqlParameter("@PercentDiscount", PercentDiscount), _
                New MySqlParameter("@DiscountAmount", DiscountAmount), New MySqlParameter("@OverPrice", OverPriceValue), _
                New MySqlParameter("@StaffID", StaffID), New MySqlParameter("@AmountType", AmountType), _
                New MySqlParameter("@NPromotionBaseOn", NPromotionBaseOn), New MySqlParameter("@NPromotionAmountTypeProduct", NPromotionAmountTypeProduct), _
                New MySqlParameter("@DiscountFromMinPriceTOMax", DiscountFromMinPriceTOMax), New MySqlParameter("@ProductAmount", ProductAmount), _
                New MySqlParameter("@PriceAmount", PriceAmount), New MySqlParameter("@BonusProductAmount", BonusProductAmount), _
                New MySqlParameter("@PriceType", PriceType), New MySqlParameter("@PriceGroupID", PriceGroupID))
        End Sub

        Public Shared Sub SetPromotionLink(ByVal objCnn As MySqlConnection, ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objTran As MySqlTransaction, ByVal PriceGroupID As Integer, ByVal LinkID As Integer)
            ' Adds one link row inside objTran and removes none. Links the group already holds
            ' stay beside the new one unless they are deleted beforehand on the same transaction.
            objDB.sqlExecute("INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (@PriceGroupID, @LinkID)", objCnn, objTran, _
                New MySqlParameter("@PriceGroupID", PriceGroupID), New MySqlParameter("@LinkID", LinkID))
        End Sub

    End Class

End Namespace
