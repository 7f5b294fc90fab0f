Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace ClsPromotions
    ''' <summary>
    ''' A promotion is a row of PromotionPriceGroup. Each of its levels is a sub price group (another
    ''' row of that table, holding the discount) tied to it by a row of Promotionlevels (holding the
    ''' range and whether the level applies only within it).
    ''' </summary>
    Public Class ClsPromotion
        ''' <summary>
        ''' Returns every PromotionPriceGroup row whose PriceGroupID equals the given sub price
        ''' group id, so it loads the row that holds one level's discount. An unknown id gives an
        ''' empty table, not an error.
        ''' </summary>
        Public Shared Function GetPromotionPriceGroupForEdit(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal SubPriceGroupID As Integer) As DataTable
            Return objDB.List("SELECT * FROM PromotionPriceGroup WHERE PriceGroupID=@p0", objCnn, SubPriceGroupID)
        End Function

        ''' <summary>
        ''' Lists one promotion's levels, each joined to its own sub price group to add that group's
        ''' name and Activated flag.
        ''' </summary>
        Public Shared Function GetPromotionLevels(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal PriceGroupID As Integer) As DataTable
            ' The inner join drops any level whose sub price group row no longer exists. Rows come
            ' in PromotionLevelStart order, not in insertion order.
            Return objDB.List("SELECT l.*, g.PromotionPriceName, g.Activated FROM Promotionlevels l JOIN PromotionPriceGroup g ON g.PriceGroupID=l.SubPriceGroupID " & _
                              "WHERE l.PriceGroupID=@p0 ORDER BY l.PromotionLevelStart", objCnn, PriceGroupID)
        End Function

        ''' <summary>
        ''' Adds a level with two inserts that must share objCnn and trans. This method neither
        ''' commits nor rolls back, so the caller must do both.
        ''' </summary>
        Public Shared Function InsertPromotionLevel(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal trans As MySqlTransaction, ByVal PriceGroupID As Integer, ByVal PromotionPriceName As String, _
                                                    ByVal PromotionLevelStart As String, ByVal PromotionLevelEnd As String, ByVal PercentDiscount As Integer, ByVal DiscountAmount As Integer, _
                                                    ByVal BonusProductAmount As Integer, ByVal AmountType As Integer, ByVal AppliedOnlyInCurrentLevel As Integer, ByVal Activated As Integer, _
                                                    ByVal VoucherTypeID As Integer, ByVal StaffID As Integer) As Integer
            ' The sub price group with the discount goes in first, because its auto-increment id
            ' becomes LAST_INSERT_ID() on this connection. The next statement reads that id, so
            ' nothing else may insert on objCnn in between.
            objDB.Execute("INSERT INTO PromotionPriceGroup (PromotionPriceName, PercentDiscount, DiscountAmount, BonusProductAmount, AmountType, Activated, NextReceiptCouponVoucherTypeID, UpdateStaffID) " & _
                          "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)", objCnn, trans, PromotionPriceName, PercentDiscount, DiscountAmount, BonusProductAmount, AmountType, Activated, VoucherTypeID, StaffID)
            ' Returns the affected row count of this second insert, not the new id. Start and End
            ' arrive as text. Text the column cannot take, such as "ten" in the tests, fails here
            ' after the first insert has already run.
            Return objDB.Execute("INSERT INTO Promotionlevels (PriceGroupID, SubPriceGroupID, PromotionLevelStart, PromotionLevelEnd, AppliedOnlyInCurrentLevel, UpdateStaffID) " & _
                                 "VALUES (@p0, LAST_INSERT_ID(), @p1, @p2, @p3, @p4)", objCnn, trans, PriceGroupID, PromotionLevelStart, PromotionLevelEnd, AppliedOnlyInCurrentLevel, StaffID)
        End Function

        ''' <summary>
        ''' Edits both halves of a level: the sub price group named by SubPriceGroupID and the link
        ''' row named by PromotionLevelID. Both ids are used exactly as given.
        ''' </summary>
        Public Shared Function UpdatePromotionLevel(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal trans As MySqlTransaction, ByVal SubPriceGroupID As Integer, ByVal PromotionLevelID As Integer, _
                                                    ByVal PromotionPriceName As String, ByVal PromotionLevelStart As String, ByVal PromotionLevelEnd As String, ByVal PercentDiscount As Integer, _
                                                    ByVal DiscountAmount As Integer, ByVal BonusProductAmount As Integer, ByVal AmountType As Integer, ByVal AppliedOnlyInCurrentLevel As Integer, _
                                                    ByVal Activated As Integer, ByVal VoucherTypeID As Integer, ByVal StaffID As Integer) As Integer
            ' Every discount column is overwritten, whatever type is in use. When an update
            ' switches from percent to amount, the stored percent becomes whatever is passed; in
            ' the tests that is 0.
            objDB.Execute("UPDATE PromotionPriceGroup SET PromotionPriceName=@p0, PercentDiscount=@p1, DiscountAmount=@p2, BonusProductAmount=@p3, AmountType=@p4, Activated=@p5, " & _
                          "NextReceiptCouponVoucherTypeID=@p6, UpdateStaffID=@p7 WHERE PriceGroupID=@p8", objCnn, trans, PromotionPriceName, PercentDiscount, DiscountAmount, BonusProductAmount, AmountType, Activated, VoucherTypeID, StaffID, SubPriceGroupID)
            ' Returns only the Promotionlevels row count. Zero means no level has that id, even if
            ' the sub price group update above matched.
            Return objDB.Execute("UPDATE Promotionlevels SET PromotionLevelStart=@p0, PromotionLevelEnd=@p1, AppliedOnlyInCurrentLevel=@p2, UpdateStaffID=@p3 WHERE PromotionLevelID=@p4", _
                                 objCnn, trans, PromotionLevelStart, PromotionLevelEnd, AppliedOnlyInCurrentLevel, StaffID, PromotionLevelID)
        End Function

        ''' <summary>
        ''' The coupon types of one category that are given on a receipt in one way, whose number
        ''' starts with VHNo (blank: all of them).
        ''' </summary>
        Public Shared Function GetVoucherCouponLastReciept(ByVal objCnn As MySqlConnection, ByVal objDB As CDBUtil, ByVal VoucherCategory As Integer, ByVal ReceiptUsage As Integer, ByVal VHNo As String) As DataTable
            ' CONCAT(@p2, '%') makes a prefix match. For example, "AB" matches "AB12", and a blank
            ' VHNo becomes '%', which matches any non-NULL number. Any % or _ inside VHNo also
            ' acts as a wildcard.
            Return objDB.List("SELECT VoucherTypeID, VHName FROM VoucherType WHERE VoucherCategory=@p0 AND ReceiptUsage=@p1 AND VHNo LIKE CONCAT(@p2, '%') ORDER BY VHName", _
                              objCnn, VoucherCategory, ReceiptUsage, VHNo)
        End Function
    End Class
End Namespace
