/*
 * Returns the VAT rate in percent, such as 19 rather than 0.19, read from
 * RARuntime.Instance.RADatDollar(2). A parse failure or any exception falls back to 19.
 */
using System;
using galvolin.common.ramain;

namespace Selvolio.Fees.Common.Vat
{
	public static class VatProvider
    {
        private const decimal _defaultVatInPercent = 19m;

        
        public static decimal GetVatInPercentFromSettings()
        {
            try
            {
                decimal vatInPercent;
                // Parsed with the current culture's number format.
                if (decimal.TryParse(RARuntime.Instance.RADatDollar(2), out vatInPercent))
                {
                    return vatInPercent;
                }
            }
            catch (Exception)
            {
            }

            return _defaultVatInPercent;
        }
    }
}
