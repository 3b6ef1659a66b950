/*
 * A Symbol for one futures contract; sCommodity and dExpirationDate are accepted but not stored,
 * and the vendor id fills both base id slots.
 */
using System;
using VTBase80;

internal class FutureContract : Symbol
{
    public FutureContract(int nClientId, string sKey, string sSymbolId, string sVendorSymbolId, string sCountry, string sExchange, enuSymbolType nSymbolType,
        string sCommodity, System.DateTime dExpirationDate)
        : base(nClientId, sKey, sSymbolId, sVendorSymbolId, sVendorSymbolId, sCountry, sExchange, nSymbolType)
    {
    }
}
