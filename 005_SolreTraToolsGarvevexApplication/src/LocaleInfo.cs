namespace SolreTra.Tools.Garvevex.Applications.Controllers {
   using SolreTra.Tools.Garvevex.Constants;

   /// <summary>
   /// Locale information for an Application.
   /// </summary>
   public class LocaleInfo {
      public LocaleSet Locale { get; }
      public string DisplayString { get; }

      internal LocaleInfo(LocaleSet locale, string displayString) {
         Locale = locale;
         DisplayString = displayString;
      }

      /// <summary>
      /// Returns a <see cref="System.String" /> that represents this instance.
      /// </summary>
      /// <returns>A <see cref="System.String" /> that represents this instance.</returns>
      public override string ToString() => $"{Locale.GetDisplayString() ?? "- "} : {DisplayString ?? " -"}";
   }
}
