''' <summary>
''' The jobs of the promotion link page, driven over HTTP through the web host as a browser
''' uses it, then the restore and save branches they rest on. Price groups 9000 and up are the
''' tests' own and are cleared after each test.
''' </summary>
<TestFixture>
Public Class PromotionLinkTests

    Private Page As PageClient

    <SetUp>
    Public Sub Arrange()
        ' A fresh client per test, so no cookie or session state reaches the next test.
        Page = New PageClient
    End Sub

    <TearDown>
    Public Sub Clear()
        ' Removes only the tests' own price groups from each table. Rows below 9000 stay
        ' untouched.
        For Each table As String In New String() {"PromotionPriceGroup", "PromotionLink", "PromotionProducts", "PromotionBonusProduct", "PromotionDiscount"}
            Db.Execute("DELETE FROM " & table & " WHERE PriceGroupID >= 9000")
        Next
    End Sub

    ' Job 1
    <Test>
    Public Sub OpenShowsFirstPanelAndFillsTheLists()
        ' TypeID 3 is the value the discount type list should come up on.
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID) VALUES (9001, 3)")
        Page.Open("LinkID=9001&PromoType=1&ToLangID=1")
        ' On opening, only the first wizard panel is shown.
        Assert.AreEqual("UsePromo", Page.Panel())
        Assert.AreEqual("3", Page.Value("RdoPromotionDiscountType"))
        ' The radio button with index 2 is the third row of GetPromotionDiscountType, which is
        ' TypeID 3.
        Assert.AreEqual("Staff role", Page.Caption("RdoPromotionDiscountType_2"))
        ' These counts come from the rows in the test database. The Coupon and Voucher lists are
        ' filled by VoucherType rows of TypeID 4 and 5 respectively.
        Assert.AreEqual(3, Page.Options("MemberGroup"))
        Assert.AreEqual(3, Page.Options("StaffRole"))
        Assert.AreEqual(2, Page.Options("Coupon"))
        Assert.AreEqual(2, Page.Options("Voucher"))
        ' The hidden PriceGroupID field carries the LinkID from the query, so later saves know
        ' which group to update.
        Assert.AreEqual("9001", Page.Value("PriceGroupID"))

        ' Each request gives its connection back, so five more requests open no new ones.
        Dim before As Integer = Db.Rows("SHOW STATUS LIKE 'Threads_connected'").Rows(0)(1)
        For n As Integer = 1 To 5
            Page.Open("LinkID=9001&PromoType=1&ToLangID=1")
        Next
        ' The connection count may rise by less than 3. Five requests that each kept a connection
        ' open would raise it by at least 5.
        Assert.Less(Db.Rows("SHOW STATUS LIKE 'Threads_connected'").Rows(0)(1) - before, 3)
    End Sub

    ' Job 2
    <Test>
    Public Sub RestoreShowsSavedLinksAndBuyAndGetDiscount()
        ' AmountType 1 with NPromotionBaseOn 2 is the buy-and-get form based on price.
        ' NPromotionAmountTypeProduct 2 picks another product, DiscountAmount 25 is an amount
        ' discount, and the last two columns fill the ordering condition.
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType, NPromotionBaseOn, PriceAmount, NPromotionAmountTypeProduct, DiscountAmount, DiscountFromMinPriceTOMax, OverPrice) VALUES (9002, 4, 1, 2, 300, 2, 25, 1, 150)")
        Db.Execute("INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (9002, 12)")
        Page.Open("LinkID=9002&PromoType=1&ToLangID=1")
        Assert.AreEqual("4", Page.Value("RdoPromotionDiscountType"))
        ' TypeID 4 puts the saved link 12 into the Coupon list.
        Assert.AreEqual("12", Page.Selected("Coupon"))
        Assert.IsTrue(Page.Checked("RdoType_4"))
        ' NPromotionBaseOn 2 checks the base-on-price button, and PriceAmount 300 is shown with
        ' two decimals.
        Assert.IsTrue(Page.Checked("RdoType_4_3"))
        Assert.AreEqual("300.00", Page.Value("txtEveryPrice"))
        Assert.IsTrue(Page.Checked("RdoOtherProduct"))
        Assert.IsTrue(Page.Checked("RdoIsDiscount"))
        ' The amount is restored with list value 0, as opposed to percent with 1, because only
        ' DiscountAmount is set.
        Assert.AreEqual("0", Page.Selected("ddlDisCountTypeAmount"))
        Assert.AreEqual("25.00", Page.Value("txtDisCountTypeAmount"))
        ' DiscountFromMinPriceTOMax 1 selects ordering value 1, and OverPrice 150 fills the
        ' over-price box.
        Assert.AreEqual("1", Page.Selected("ddlOrderingPrice"))
        Assert.AreEqual("150.00", Page.Value("txtPriceForProductMoreThan"))
    End Sub

    <Test>
    Public Sub RestoreEachPromoType1Form()
        ' Each row reaches one restore branch. The branches are percent only, amount only, both
        ' set, AmountType 100, single price by pieces, bonus, and a percent with no base chosen.
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, PercentDiscount) VALUES (9011, 2, 15)")
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, DiscountAmount) VALUES (9012, 2, 40.5)")
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, PercentDiscount, DiscountAmount) VALUES (9013, 2, 15, 40)")
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType) VALUES (9014, 2, 100)")
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType, PriceType, DiscountAmount, NPromotionBaseOn, ProductAmount, NPromotionAmountTypeProduct) VALUES (9015, 2, 1, 1, 99, 1, 3, 1)")
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType, BonusProductAmount, NPromotionBaseOn, ProductAmount, NPromotionAmountTypeProduct) VALUES (9016, 2, 2, 1, 1, 2, 1)")
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType, PercentDiscount, NPromotionBaseOn, NPromotionAmountTypeProduct) VALUES (9017, 2, 1, 5, 0, 0)")

        Page.Open("LinkID=9011&PromoType=1&ToLangID=1")
        Assert.IsTrue(Page.Checked("RdoType_1"))
        Assert.AreEqual("15.00", Page.Value("txtDiscountPercent"))
        ' With neither ordering nor over-price stored, the list stays at 0 and the box stays
        ' empty.
        Assert.AreEqual("0", Page.Selected("ddlOrderingPrice"))
        Assert.AreEqual("", Page.Value("txtPriceForProductMoreThan"))

        Page.Open("LinkID=9012&PromoType=1&ToLangID=1")
        Assert.IsTrue(Page.Checked("RdoType_2"))
        Assert.AreEqual("40.50", Page.Value("txtDiscountAmount"))

        Page.Open("LinkID=9013&PromoType=1&ToLangID=1")
        ' When percent and amount are both stored, neither discount button is checked.
        Assert.IsFalse(Page.Checked("RdoType_1") Or Page.Checked("RdoType_2"), "percent and amount both set")

        Page.Open("LinkID=9014&PromoType=1&ToLangID=1")
        ' AmountType 100 checks the per-product discount button. The staff-role save writes the
        ' same value.
        Assert.IsTrue(Page.Checked("RdoType_3"))

        ' AmountType 1 with PriceType 1 is a single price. NPromotionBaseOn 1 checks the pieces
        ' button, and NPromotionAmountTypeProduct 1 checks the same-product button. ProductAmount
        ' 3 and DiscountAmount 99 fill the two boxes.
        Page.Open("LinkID=9015&PromoType=1&ToLangID=1")
        Assert.IsTrue(Page.Checked("RdoType_4") And Page.Checked("RdoType_4_1") And Page.Checked("RdoSameProduct") And Page.Checked("RdoOnePrice"))
        Assert.AreEqual("3", Page.Value("txtEveryAmount"))
        Assert.AreEqual("99.00", Page.Value("txtOnePrice"))

        ' AmountType 2 restores as a bonus, with BonusProductAmount 1 shown as the amount. Neither
        ' the discount button nor the single-price button is checked.
        Page.Open("LinkID=9016&PromoType=1&ToLangID=1")
        Assert.IsTrue(Page.Checked("RdoIsBonus"))
        Assert.IsFalse(Page.Checked("RdoIsDiscount") Or Page.Checked("RdoOnePrice"))
        Assert.AreEqual("1", Page.Value("txtAmount"))

        ' With AmountType 1 and a percent of 5, percent mode is selected as list value 1.
        ' NPromotionBaseOn 0 checks neither base button.
        Page.Open("LinkID=9017&PromoType=1&ToLangID=1")
        Assert.IsTrue(Page.Checked("RdoIsDiscount"))
        Assert.AreEqual("1", Page.Selected("ddlDisCountTypeAmount"))
        Assert.AreEqual("5.00", Page.Value("txtDisCountTypeAmount"))
        Assert.IsFalse(Page.Checked("RdoType_4_1") Or Page.Checked("RdoType_4_3"))
    End Sub

    <Test>
    Public Sub RestoreLevelListsAndEachLinkList()
        ' AmountType 3 is the level form that PromoType 2 reads. Each row's TypeID decides which
        ' list shows its links.
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType, NPromotionBaseOn, NPromotionAmountTypeProduct) VALUES (9021, 5, 3, 2, 1)")
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType) VALUES (9022, 3, 3)")
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID) VALUES (9023, 1)")
        Db.Execute("INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (9021, 22), (9022, 1), (9022, 3), (9023, 21), (9023, 2)")

        Page.Open("LinkID=9021&PromoType=2&ToLangID=1")
        ' The level radio groups are restored from NPromotionBaseOn and
        ' NPromotionAmountTypeProduct.
        Assert.AreEqual("2", Page.Value("RdoNBaseON"))
        Assert.AreEqual("1", Page.Value("RdoNPromoAmountType"))
        ' TypeID 5 puts link 22 into the Voucher list and leaves the Coupon list empty.
        Assert.AreEqual("22", Page.Selected("Voucher"))
        Assert.AreEqual("", Page.Selected("Coupon"))

        Page.Open("LinkID=9022&PromoType=2&ToLangID=1")
        ' Group 9022 stores no base or amount type, so neither level group has a checked button,
        ' and Value returns Nothing.
        Assert.IsNull(Page.Value("RdoNBaseON"))
        Assert.IsNull(Page.Value("RdoNPromoAmountType"))
        ' TypeID 3 shows both links as selected staff roles.
        Assert.AreEqual("1,3", Page.Selected("StaffRole"))

        ' Link 21 must not select member group 1 or 2.
        Page.Open("LinkID=9023&PromoType=1&ToLangID=1")
        Assert.AreEqual("2", Page.Selected("MemberGroup"))
        ' The staff role list stays unselected, since TypeID 1 routes the links to member groups
        ' only.
        Assert.AreEqual("", Page.Selected("StaffRole"))
    End Sub

    ' Job 3
    <Test>
    Public Sub TextsFollowTheChosenLanguageOnPostbacks()
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID) VALUES (9031, 2)")
        ' ToLangID=2 makes the page render the language 2 texts, and the session keeps that
        ' language.
        Page.Open("LinkID=9031&PromoType=1&ToLangID=2")
        Assert.AreEqual("ใช้โปรโมชั่นนี้กับ", Page.Text("lb0"))
        Assert.AreEqual("ส่วนลดกำหนดตามสินค้า", Page.Caption("RdoType_3"))
        Assert.AreEqual("ชิ้น", Page.Caption("RdoNBaseON_0"))
        ' Option texts inside lists are translated as well, not only labels.
        StringAssert.Contains(">จากราคาต่ำสุดไปสูงสุด</option>", Page.Html)
        ' The postback carries no language in the form, yet the next panel still shows language 2
        ' texts, taken from the session.
        Page.Post("btNextPage1")
        Assert.AreEqual("UsePromoType", Page.Panel())
        Assert.AreEqual("ประเภทโปรโมชั่น", Page.Text("lb1"))
        Assert.AreEqual("สินค้าเดียวกัน", Page.Caption("RdoSameProduct"))

        ' Opening again with ToLangID=1 switches the same session back to language 1 texts.
        Page.Open("LinkID=9031&PromoType=1&ToLangID=1")
        Assert.AreEqual("Promotion type", Page.Text("lb1"))
        Assert.AreEqual("Single price", Page.Caption("RdoOnePrice"))
    End Sub

    ' Job 4
    <Test>
    Public Sub WizardStepsForPromoType1()
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID) VALUES (9041, 1)")
        Page.Open("LinkID=9041&PromoType=1&ToLangID=1")
        ' TypeID 1 leads from the first panel to the member group list.
        Page.Post("btNextPage1")
        Assert.AreEqual("UseMember", Page.Panel())
        ' Once a group is chosen, the next step is the promotion type.
        Page.Post("btNextPage2", "MemberGroup=1")
        Assert.AreEqual("UsePromoType", Page.Panel())
        ' Going back from the promotion type returns to the list panel it came from, and then to
        ' the first panel.
        Page.Post("btPreviousPage3")
        Assert.AreEqual("UseMember", Page.Panel())
        Page.Post("btPreviousPage2")
        Assert.AreEqual("UsePromo", Page.Panel())
        ' TypeID 2 has no list to choose, so both directions skip straight between the first panel
        ' and the promotion type.
        Page.Post("btNextPage1", "RdoPromotionDiscountType=2")
        Assert.AreEqual("UsePromoType", Page.Panel())
        Page.Post("btPreviousPage3")
        Assert.AreEqual("UsePromo", Page.Panel())
        ' TypeID 3 goes through the staff role list before the promotion type.
        Page.Post("btNextPage1", "RdoPromotionDiscountType=3")
        Assert.AreEqual("UseStaff", Page.Panel())
        Page.Post("btNextPage6", "StaffRole=2")
        Assert.AreEqual("UsePromoType", Page.Panel())
        ' The promotion type is followed by the price conditions and then the confirmation panel.
        ' Back from the conditions returns to the promotion type.
        Page.Post("btNextPage3")
        Assert.AreEqual("UseConditionPrice", Page.Panel())
        Page.Post("btPreviousPage4")
        Assert.AreEqual("UsePromoType", Page.Panel())
        Page.Post("btNextPage3")
        Page.Post("btNextPage4")
        Assert.AreEqual("ConfirmData", Page.Panel())
    End Sub

    <Test>
    Public Sub WizardStepsForPromoType2()
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID) VALUES (9042, 2)")
        Page.Open("LinkID=9042&PromoType=2&ToLangID=1")
        Page.Post("btNextPage1")
        ' For PromoType 2, the level panel takes the place of the promotion type after the first
        ' step.
        Assert.AreEqual("PromoLevel", Page.Panel())
        Page.Post("btPreviousPage9")
        Assert.AreEqual("UsePromo", Page.Panel())
        ' Coupons (TypeID 4) get their own list before the level panel, and back from the level
        ' panel returns to that list.
        Page.Post("btNextPage1", "RdoPromotionDiscountType=4")
        Assert.AreEqual("UseCoupon", Page.Panel())
        Page.Post("btNextPage7", "Coupon=11")
        Assert.AreEqual("PromoLevel", Page.Panel())
        Page.Post("btPreviousPage9")
        Assert.AreEqual("UseCoupon", Page.Panel())
        Page.Post("btPreviousPage7")
        ' Vouchers (TypeID 5) take the same route through their own list.
        Page.Post("btNextPage1", "RdoPromotionDiscountType=5")
        Assert.AreEqual("UseVoucher", Page.Panel())
        Page.Post("btNextPage8", "Voucher=21")
        Page.Post("btNextPage9")
        ' Back from the price conditions returns to the level panel, not to the promotion type.
        Assert.AreEqual("UseConditionPrice", Page.Panel())
        Page.Post("btPreviousPage4")
        Assert.AreEqual("PromoLevel", Page.Panel())
    End Sub

    ' Job 5
    <Test>
    Public Sub SavePromoType1ForMemberGroups()
        ' Stored as a bonus with products and bonus products, so the save shows what a percent
        ' discount overwrites and what it clears.
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType, BonusProductAmount, NPromotionBaseOn, NPromotionAmountTypeProduct) VALUES (9051, 3, 2, 4, 1, 1)")
        Db.Execute("INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (9051, 2)")
        Db.Execute("INSERT INTO PromotionProducts (PriceGroupID, ProductID) VALUES (9051, 7)")
        Db.Execute("INSERT INTO PromotionBonusProduct (PriceGroupID, ProductID) VALUES (9051, 8)")
        Page.Open("LinkID=9051&PromoType=1&ToLangID=1")
        Page.Post("btNextPage1", "RdoPromotionDiscountType=1")
        Page.Post("btNextPage2", "MemberGroup=1", "MemberGroup=3")
        Page.Post("btNextPage3", "TypeGroup=RdoType_1", "txtDiscountPercent=12")
        Page.Post("btNextPage4", "ddlOrderingPrice=1", "txtPriceForProductMoreThan=250.5")
        ' Saving from the confirmation panel shows the success text and swaps the Yes button for
        ' Close.
        Page.Post("btYes")
        Assert.AreEqual("Save data successfully.", Page.Text("lb13"))
        StringAssert.DoesNotContain("name=""btYes""", Page.Html)
        StringAssert.Contains("name=""btClose""", Page.Html)

        Dim row As DataRow = Db.Group(9051)
        Assert.AreEqual(1, row("TypeID"))
        ' The posted percent 12 replaces the bonus form, so AmountType and BonusProductAmount both
        ' go to 0.
        Assert.AreEqual(12, row("PercentDiscount"))
        Assert.AreEqual(0, row("AmountType"))
        Assert.AreEqual(0, row("BonusProductAmount"))
        ' Ordering value 1 and over-price 250.5 are stored as posted.
        Assert.AreEqual(1, row("DiscountFromMinPriceTOMax"))
        Assert.AreEqual(250.5, row("OverPrice"))
        ' The old link 2 is replaced by the two chosen member groups.
        Assert.AreEqual("1,3", Db.Links(9051))
        ' Product rows are cleared, but the bonus product row is kept.
        Assert.AreEqual(0, Db.Count("PromotionProducts", 9051))
        Assert.AreEqual(1, Db.Count("PromotionBonusProduct", 9051))
    End Sub

    <Test>
    Public Sub SavePromoType1ForTheOtherDiscountTypes()
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, OverPrice) VALUES (9052, 1, 80), (9053, 1, 0), (9054, 1, 0), (9055, 1, 0)")
        Db.Execute("INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (9052, 2), (9053, 2), (9054, 2), (9055, 2)")
        Db.Execute("INSERT INTO PromotionProducts (PriceGroupID, ProductID) VALUES (9052, 7), (9053, 7), (9054, 7)")
        Db.Execute("INSERT INTO PromotionBonusProduct (PriceGroupID, ProductID) VALUES (9053, 8)")
        Db.Execute("INSERT INTO PromotionDiscount (PriceGroupID, ProductID) VALUES (9053, 9)")

        ' Every customer: amount discount, links kept, a non-positive over-price left empty.
        Page.Open("LinkID=9052&PromoType=1&ToLangID=1")
        ' Post sends every field of the form, so the save can be clicked straight from the first
        ' panel with all values set at once.
        Page.Post("btYes", "RdoPromotionDiscountType=2", "TypeGroup=RdoType_2", "txtDiscountAmount=30.25", "txtPriceForProductMoreThan=-5")
        Assert.AreEqual("Save data successfully.", Page.Text("lb13"))
        Dim row As DataRow = Db.Group(9052)
        Assert.AreEqual(2, row("TypeID"))
        Assert.AreEqual(30.25, row("DiscountAmount"))
        ' The posted over-price of -5 ends up as NULL, even though 80 was stored before.
        Assert.IsTrue(IsDBNull(row("OverPrice")))
        ' TypeID 2 has no list, so the existing link is kept rather than replaced.
        Assert.AreEqual("2", Db.Links(9052))
        Assert.AreEqual(0, Db.Count("PromotionProducts", 9052))

        ' Staff roles: discount set for each product keeps the products, clears bonus and discount rows.
        Page.Open("LinkID=9053&PromoType=1&ToLangID=1")
        Page.Post("btYes", "RdoPromotionDiscountType=3", "StaffRole=1", "StaffRole=2", "TypeGroup=RdoType_3")
        Assert.AreEqual("Save data successfully.", Page.Text("lb13"))
        ' The per-product discount stores AmountType 100.
        Assert.AreEqual(100, Db.Group(9053)("AmountType"))
        Assert.AreEqual("1,2", Db.Links(9053))
        ' The product row survives, while the bonus and discount rows are removed.
        Assert.AreEqual(1, Db.Count("PromotionProducts", 9053))
        Assert.AreEqual(0, Db.Count("PromotionBonusProduct", 9053))
        Assert.AreEqual(0, Db.Count("PromotionDiscount", 9053))

        ' Coupons: every 3 pieces, a bonus of another product.
        Page.Open("LinkID=9054&PromoType=1&ToLangID=1")
        Page.Post("btYes", "RdoPromotionDiscountType=4", "Coupon=12", "TypeGroup=RdoType_4", "BaseOn=RdoType_4_1", "txtEveryAmount=3", "GetType=RdoIsBonus", "txtAmount=1", "BonusProduct=RdoOtherProduct")
        row = Db.Group(9054)
        Assert.AreEqual(4, row("TypeID"))
        ' The bonus form stores AmountType 2. Pieces give base 1, the other-product button gives
        ' amount type 2, and 3 and 1 are stored as the counts.
        Assert.AreEqual(2, row("AmountType"))
        Assert.AreEqual(1, row("NPromotionBaseOn"))
        Assert.AreEqual(3, row("ProductAmount"))
        Assert.AreEqual(1, row("BonusProductAmount"))
        Assert.AreEqual(2, row("NPromotionAmountTypeProduct"))
        Assert.AreEqual("12", Db.Links(9054))
        Assert.AreEqual(0, Db.Count("PromotionProducts", 9054))

        ' Vouchers: every 500 Baht, one single price.
        Page.Open("LinkID=9055&PromoType=1&ToLangID=1")
        Page.Post("btYes", "RdoPromotionDiscountType=5", "Voucher=21", "Voucher=22", "TypeGroup=RdoType_4", "BaseOn=RdoType_4_3", "txtEveryPrice=500.5", "GetType=RdoOnePrice", "txtOnePrice=199.75", "BonusProduct=RdoSameProduct")
        row = Db.Group(9055)
        Assert.AreEqual(5, row("TypeID"))
        ' The single-price form stores AmountType 1 with PriceType 1. The price goes into
        ' DiscountAmount with the percent zeroed, and the every-price value goes into PriceAmount
        ' with base 2.
        Assert.AreEqual(1, row("AmountType"))
        Assert.AreEqual(1, row("PriceType"))
        Assert.AreEqual(199.75, row("DiscountAmount"))
        Assert.AreEqual(0, row("PercentDiscount"))
        Assert.AreEqual(2, row("NPromotionBaseOn"))
        Assert.AreEqual(500.5, row("PriceAmount"))
        ' Both chosen vouchers replace the old link.
        Assert.AreEqual("21,22", Db.Links(9055))
    End Sub

    ' Job 6
    <Test>
    Public Sub SavePromoType2StoresTheLevel()
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, PriceType) VALUES (9061, 1, 1), (9062, 3, 0)")
        Db.Execute("INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (9061, 1), (9062, 1)")
        Page.Open("LinkID=9061&PromoType=2&ToLangID=1")
        ' TypeID 1 stored earlier sends PromoType 2 through the member group list, then the level
        ' panel.
        Page.Post("btNextPage1")
        Page.Post("btNextPage2", "MemberGroup=2", "MemberGroup=3")
        Page.Post("btNextPage9", "RdoNBaseON=2", "RdoNPromoAmountType=1")
        Page.Post("btNextPage4", "ddlOrderingPrice=1", "txtPriceForProductMoreThan=99")
        Page.Post("btYes")
        Assert.AreEqual("Save data successfully.", Page.Text("lb13"))
        Dim row As DataRow = Db.Group(9061)
        ' Level saves store AmountType 3 with the two level choices.
        Assert.AreEqual(3, row("AmountType"))
        Assert.AreEqual(2, row("NPromotionBaseOn"))
        Assert.AreEqual(1, row("NPromotionAmountTypeProduct"))
        Assert.AreEqual(1, row("DiscountFromMinPriceTOMax"))
        Assert.AreEqual(99, row("OverPrice"))
        ' The stored PriceType 1 is reset to 0 by this save.
        Assert.AreEqual(0, row("PriceType"))
        Assert.AreEqual("2,3", Db.Links(9061))

        Page.Open("LinkID=9062&PromoType=2&ToLangID=1")
        ' TypeID 3 comes from the stored row, so the posted staff role 3 becomes the only link.
        Page.Post("btYes", "StaffRole=3", "RdoNBaseON=1", "RdoNPromoAmountType=2")
        Assert.AreEqual(2, Db.Group(9062)("NPromotionAmountTypeProduct"))
        Assert.AreEqual("3", Db.Links(9062))
    End Sub

    ' Job 7
    <Test>
    Public Sub FailedSaveShowsTheErrorAndKeepsYesAndNo()
        ' AmountType 0 leaves the level radio groups unchecked, so RdoNBaseON is never posted.
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID, AmountType, PercentDiscount) VALUES (9071, 1, 0, 10), (9072, 3, 0, 10)")
        Db.Execute("INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (9071, 1), (9072, 1)")
        For Each group As Integer In New Integer() {9071, 9072}
            Page.Open("LinkID=" & group & "&PromoType=2&ToLangID=1")
            ' Both lists are posted; the stored TypeID decides which one would become the links.
            Page.Post("btYes", "MemberGroup=2", "StaffRole=2", "RdoNPromoAmountType=1")
            ' The failure message, which names the Integer type, is shown in the result label.
            StringAssert.Contains("Integer", Page.Text("lb13"))
            ' After a failure, Yes and No stay available and Close is not offered, so the user can
            ' try again.
            StringAssert.Contains("name=""btYes""", Page.Html)
            StringAssert.Contains("name=""btNo""", Page.Html)
            StringAssert.DoesNotContain("name=""btClose""", Page.Html)
            ' Nothing is written: AmountType stays 0 and the link stays 1. Had group 9071 been
            ' saved, its link would have become member group 2.
            Assert.AreEqual(0, Db.Group(group)("AmountType"))
            Assert.AreEqual("1", Db.Links(group))
        Next
    End Sub

    ' Job 8
    <Test>
    Public Sub NoSavesNothingAndAnEmptyListShowsItsValidator()
        Db.Execute("INSERT INTO PromotionPriceGroup (PriceGroupID, TypeID) VALUES (9081, 4)")
        Db.Execute("INSERT INTO PromotionLink (PriceGroupID, LinkID) VALUES (9081, 11)")
        Page.Open("LinkID=9081&PromoType=1&ToLangID=1")
        ' On opening, the coupon list has a selection, so its validator is hidden.
        StringAssert.Contains("<span id=""RequiredFieldValidator3"" style=""visibility:hidden;", Page.Html)
        ' No returns to the price conditions without saving. TypeID stays 4 and the posted percent
        ' 50 is not stored.
        Page.Post("btNo", "RdoPromotionDiscountType=2", "TypeGroup=RdoType_1", "txtDiscountPercent=50")
        Assert.AreEqual("UseConditionPrice", Page.Panel())
        Assert.AreEqual(4, Db.Group(9081)("TypeID"))
        Assert.AreEqual(0, Db.Group(9081)("PercentDiscount"))

        ' An empty Coupon value posts no coupon at all.
        Page.Post("btNextPage7", "Coupon=")
        ' The coupon validator now shows its message, while the first list's validator stays
        ' hidden.
        StringAssert.Contains("<span id=""RequiredFieldValidator3"" style=""color:Red;"">Please select a coupon.</span>", Page.Html)
        StringAssert.Contains("<span id=""RequiredFieldValidator1"" style=""visibility:hidden;", Page.Html)
        ' The failed step leaves the stored link 11 as it was.
        Assert.AreEqual("11", Db.Links(9081))
    End Sub

End Class
