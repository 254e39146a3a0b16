using System;
using System.Globalization;
using System.Linq;

namespace CSAddOn
{
  public class ConversionFunctions
  {
    /// <summary>
    /// Read once when the object is created, from the current culture that Convert.ToDouble reads
    /// with, and used for every later conversion.
    /// </summary>
    string DecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
    public double USStringToDouble(string Data)
    {
      string StringToConvert;
      StringToConvert = Data.Trim();
      if (Data.Contains("."))
      {
        StringToConvert = Data.Replace(".", DecimalSeparator);
      }
      if (Data.Contains(","))
      {
        StringToConvert = Data.Replace(",", DecimalSeparator);
      }
      return Convert.ToDouble(StringToConvert);
    }
    public string AlwaysADot(string Data)
    {
      if (Data.Contains(","))
      {
        Data = Data.Replace(",", ".");
      }
      return Data;
    }
  }
}
