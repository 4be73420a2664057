/*
 * Names four project codes as constants and lists them together through All.
 */
using System.Collections.Generic;

namespace Authentic.Real.Services.Datas
{
  public static class ProjetPlanete
{
    public const string Teleacte2008 = "tele@ctes_2008";
    public const string TeleacteV4 = "tele@ctes_v4";
    public const string FICEN = "ficen";
    public const string Safer = "dia_safer";

    public static List<string> All
    {
      get
      {
        // Each read builds a new list, so callers' edits stay local.
        return new List<string>() { Teleacte2008, TeleacteV4, FICEN, Safer};
      }
    }
}
}
