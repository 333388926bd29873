' Integer-backed choices for order settings: which option to buy, which price to buy or sell at,
' and how a buy size is expressed.
Namespace IB_Data_Feed
    Friend Enum OrderOptionBuyPreference
        InTheMoney = 0
        OutOfMoney = 1
        BestOpenInterest = 2
        LowestImpliedVolatility = 3
        HighestVolumeToday = 4
    End Enum

    Friend Enum OrderBuySellPricing
        BSAsk = 0
        BSMid = 1
        BSBid = 2
        BSDMarket = 3
        BSCost = 4
    End Enum

    Friend Enum OrderSettingBuyType
        BuyAmount = 0
        BuyPercent = 1
        BuyNumContracts = 2
    End Enum
End Namespace
