/*
 * Builds the parameter objects for touch-probe measuring cycles from points the user picks on a
 * workpiece. erzeugeDaten stores the approach distance, safety distance, tool and workplane of the
 * call in fields and copies both distances into the shared picker. It then dispatches on the cycle
 * number found in the clicked menu item's header to one private builder per cycle. Each builder
 * asks the picker for measuring points, which also creates probe objects on them, and derives
 * heights, axes, travel directions, centres, lengths or tolerance limits into a new data object.
 * Several builders pass a derived point through manipuliereBezugspunkt, which zeroes it, keeps it,
 * or maps it into the project's first real workplane, depending on global probe settings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using VISICAD;
using DatenModell;
using ZENLELIN.BaseGeo;
using LandeVan.DatenImpl;
using System.Windows.Controls;
using LandeVan.Config;
using LandeVan.Modell;

namespace LandeVan
{
  /// <summary>
  /// Per-call settings live in fields so the private builders can read them without extra
  /// parameters. Each erzeugeDaten call overwrites these fields before any builder runs, so a
  /// builder always sees the values of the current call.
  /// </summary>
  class DatenFactoryHeidenhain
  {
    /// <summary>
    /// One picker serves every call. Its approach distance, safety distance and quick-select flag
    /// persist between calls and are changed only through erzeugeDaten and
    /// setPicker_SchnellselektionEin.
    /// </summary>
    VISIDatenPicker myPicker = new VISIDatenPicker();
    double currentAnfahrweg;
    MenuItem currentMI;
    MessWerkzeug currentMessTool;
    WorkPlaneKomponente currentWorkplane;
    /// <summary>
    /// Holds 100 until the first erzeugeDaten call replaces it. Every builder adds it to the
    /// rounded-up top of the workpiece to get the safe height.
    /// </summary>
    double currentSicherheitsAbstand = 100;
    /// <summary>
    /// Read only by findeZielWorkplane, when a reference point is to be stored in another
    /// coordinate system.
    /// </summary>
    Projekt currentProjekt;

    /// <summary>
    /// The project is kept for later lookups of the target workplane and is not read here. If it is
    /// null, reference-point transformation fails once manipuliereBezugspunkt reaches
    /// findeZielWorkplane.
    /// </summary>
    public DatenFactoryHeidenhain(Projekt myProjekt)
    {
      currentProjekt = myProjekt;
    }

    /// <summary>
    /// Versucht, anhand des MenuItems, das geklickt wurde, "herauszufinden", welchen Zyklus der User haben will,
    /// und erzeugt diesen.
    /// </summary>
    public IDatenTchProbe erzeugeDaten(MenuItem senderMI, MessWerkzeug messTool, WorkPlaneKomponente myWorkplane, double anfahrweg, double sicherheitsAbstand)
    {
      // Fields are filled first because the builders read currentAnfahrweg and
      // currentSicherheitsAbstand, not the parameters. The picker gets its own copies of both
      // distances, so the points it creates use the same values as the data objects.
      currentMI = senderMI;
      currentWorkplane = myWorkplane;
      currentMessTool = messTool;
      currentAnfahrweg = anfahrweg;
      myPicker.CurrentAnfahrweg = anfahrweg;
      currentSicherheitsAbstand = sicherheitsAbstand;
      myPicker.CurrentSicherheitsAbstand = sicherheitsAbstand;


      // Dispatch is a substring test on the header text, checked in this order, and the first
      // listed number found anywhere in the header wins. A header containing both "400" and "420"
      // therefore yields cycle 400, so keep the order in mind when adding numbers that contain one
      // another.
      if (senderMI.Header.ToString().Contains("400"))
      {
        return erzeugeDatenTP400_2Punkte(messTool);
      }
      if (senderMI.Header.ToString().Contains("401"))
      {
        return erzeugeDatenTP401_2MittelPunkteZyl(messTool);
      }
      if (senderMI.Header.ToString().Contains("402"))
      {
        return erzeugeDatenTP402_2MittelPunkteZylAussen(messTool);
      }
      if (senderMI.Header.ToString().Contains("403"))
      {
        return erzeugeDatenTP403_2PunkteDrehachse(messTool);
      }
      if (senderMI.Header.ToString().Contains("408"))
      {
        return erzeugeDatenTP408_NuteInnen(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("409"))
      {
        return erzeugeDatenTP409_NuteAussen(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("410"))
      {
        return erzeugeDatenTP410_RechteckInnen(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("411"))
      {
        return erzeugeDatenTP411_RechteckAussen(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("412"))
      {
        return erzeugeDatenTP412_Bohrung(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("413"))
      {
        return erzeugeDatenTP413_Zapfen(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("414"))
      {
        return erzeugeDatenTP414_4PunkteEckeAussen(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("415"))
      {
        return erzeugeDatenTP415_4PunkteEckeInnen(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("417"))
      {
        return erzeugeDatenTP417_1Punkt(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("418"))
      {
        return erzeugeDatenTP418_4PunkteZyl(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("419"))
      {
        return erzeugeDatenTP419_1PunktEinzelneAchse(messTool, myWorkplane);
      }
      if (senderMI.Header.ToString().Contains("420"))
      {
        return erzeugeDatenTP420_2Punkte(messTool);
      }
      if (senderMI.Header.ToString().Contains("421"))
      {
        return erzeugeDatenTP421_KreisInnen(messTool);
      }
      if (senderMI.Header.ToString().Contains("422"))
      {
        return erzeugeDatenTP422_KreisAussen(messTool);
      }
      if (senderMI.Header.ToString().Contains("423"))
      {
        return erzeugeDatenTP423_RechteckInnen(messTool);
      }
      if (senderMI.Header.ToString().Contains("424"))
      {
        return erzeugeDatenTP424_RechteckAussen(messTool);
      }
      if (senderMI.Header.ToString().Contains("425"))
      {
        return erzeugeDatenTP425_BreiteInnen(messTool);
      }
      if (senderMI.Header.ToString().Contains("426"))
      {
        return erzeugeDatenTP426_BreiteAussen(messTool);
      }
      if (senderMI.Header.ToString().Contains("427"))
      {
        return erzeugeDatenTP427_1PunktKoordinate(messTool);
      }
      if (senderMI.Header.ToString().Contains("431"))
      {
        return erzeugeDatenTP431_3PunktEbene(messTool);
      }
      if (senderMI.Header.ToString().Contains("444"))
      {
        return erzeugeDatenTP444_1PunktFuer3D(messTool);
      }
      // No listed cycle number was found, so nothing is picked, no probe object is created, and
      // the caller receives null.
      return null;
    }

    /// <summary>
    /// Changes the quick-selection mode of the shared picker for every later pick until it is set
    /// again.
    /// </summary>
    public void setPicker_SchnellselektionEin(bool aktiv)
    {
      myPicker.SchnellSelektion_Aktiv = aktiv;
    }

    #region Erstellen der Datenobjekte für die Zyklen

    /// <summary>
    /// Two single points give a line along X or Y. The first point's normal decides the measuring
    /// axis, and the second point's normal must agree with it. The points are sorted along the line
    /// and get a travel direction facing into the surface. Any rejection deletes the probe objects
    /// of both points and rethrows.
    /// </summary>
    private DatenTchProbe400 erzeugeDatenTP400_2Punkte(MessWerkzeug messTool)
    {
      DatenTchProbe400 data = new DatenTchProbe400(currentAnfahrweg);
      MesspunktVisi[] mpArray = myPicker.PickEinzelPunkte_HalteHöhe_ErzeugeTaster(messTool.myTaster, 2);

      data.Messpunkte = mpArray.ToList();
      // Safe height is the workpiece's highest Z rounded up, plus the safety distance. For
      // example, Zmax 42.3 with distance 100 gives 43 + 100 = 143.
      data.SichereHoehe = Math.Ceiling(mpArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = mpArray[0].Z_FlächenPunktRelInMillimeter;

      // The exception object is built once so every rejection path throws the same message.
      // Because it is thrown inside the try, it passes through the cleanup below.
      Exception NotSupported = new Exception("Ungültige Auswahl: Die beiden Punkte für 400 müssen auf einer Linie in X- oder Y-Richtung gewählt werden.");
      try
      {
        // A normal lying more along Y than X means the surface faces Y, so the measurement runs
        // along Y with a preset rotation of 0. For example, normal (0.1, -0.99) passes because 0.1
        // <= 0.99.
        if (Math.Abs(mpArray[0].X_NormVector_Rel) <= Math.Abs(mpArray[0].Y_NormVector_Rel))
        {
          data.MessAchse = (int)Achse.Y;
          data.VoreinstellungGrunddrehung = 0;
          // The X components are compared after rounding to one decimal, so 0.04 and -0.03 both
          // become 0.0 and match. A difference like 0.0 versus 0.2 rejects the pair as not lying
          // on one straight face.
          if (Math.Round(mpArray[0].X_NormVector_Rel, 1) != Math.Round(mpArray[1].X_NormVector_Rel, 1))
          {
            throw NotSupported;
          }
          // The point with the smaller X becomes point 1, so the pair reaches the data object in
          // ascending X order whatever order the user clicked.
          if (mpArray[0].X_FlächenPunktRelInMillimeter <= mpArray[1].X_FlächenPunktRelInMillimeter)
          {
            data.XPunkt1 = mpArray[0].X_FlächenPunktRelInMillimeter;
            data.YPunkt1 = mpArray[0].Y_FlächenPunktRelInMillimeter;
            data.XPunkt2 = mpArray[1].X_FlächenPunktRelInMillimeter;
            data.YPunkt2 = mpArray[1].Y_FlächenPunktRelInMillimeter;
          }
          else
          {
            data.XPunkt1 = mpArray[1].X_FlächenPunktRelInMillimeter;
            data.YPunkt1 = mpArray[1].Y_FlächenPunktRelInMillimeter;
            data.XPunkt2 = mpArray[0].X_FlächenPunktRelInMillimeter;
            data.YPunkt2 = mpArray[0].Y_FlächenPunktRelInMillimeter;
          }
          // The sign of the first normal's Y component picks the travel direction. A normal of -1
          // gives +1 and a normal of +1 gives -1, so the probe moves against the normal, toward
          // the surface.
          if (mpArray[0].Y_NormVector_Rel < 0)
          {
            data.VerfahrRichtung = 1;
          }
          else
          {
            data.VerfahrRichtung = -1;
          }
        }
        else if (Math.Abs(mpArray[0].Y_NormVector_Rel) <= Math.Abs(mpArray[0].X_NormVector_Rel))
        {
          // Normal mostly along X: the measurement runs along X with a preset rotation of 90.
          // Points are sorted by ascending Y instead of X, and the Y components of both normals
          // must agree after rounding.
          data.MessAchse = (int)Achse.X;
          data.VoreinstellungGrunddrehung = 90;
          if (Math.Round(mpArray[0].Y_NormVector_Rel, 1) != Math.Round(mpArray[1].Y_NormVector_Rel, 1))
          {
            throw NotSupported;
          }
          if (mpArray[0].Y_FlächenPunktRelInMillimeter <= mpArray[1].Y_FlächenPunktRelInMillimeter)
          {
            data.XPunkt1 = mpArray[0].X_FlächenPunktRelInMillimeter;
            data.YPunkt1 = mpArray[0].Y_FlächenPunktRelInMillimeter;
            data.XPunkt2 = mpArray[1].X_FlächenPunktRelInMillimeter;
            data.YPunkt2 = mpArray[1].Y_FlächenPunktRelInMillimeter;
          }
          else
          {
            data.XPunkt1 = mpArray[1].X_FlächenPunktRelInMillimeter;
            data.YPunkt1 = mpArray[1].Y_FlächenPunktRelInMillimeter;
            data.XPunkt2 = mpArray[0].X_FlächenPunktRelInMillimeter;
            data.YPunkt2 = mpArray[0].Y_FlächenPunktRelInMillimeter;
          }
          if (mpArray[0].X_NormVector_Rel < 0)
          {
            data.VerfahrRichtung = 1;
          }
          else
          {
            data.VerfahrRichtung = -1;
          }
        }
        else
        {
          throw NotSupported;
        }
      }
      catch (Exception)
      {
        // Both probe objects are removed before rethrowing, so a rejected selection leaves no
        // probe markers behind.
        foreach (var mp in mpArray)
        {
          mp.deleteTaster();

        }
        // The bare throw passes the original exception on to the caller unchanged.
        throw;
      }
      return data;
    }

    /// <summary>
    /// Two bores are picked one after the other and each yields an absolute centre. The centres are
    /// ordered by X and scaled by 1000. The preset rotation follows whichever axis separates them
    /// more.
    /// </summary>
    private DatenTchProbe401 erzeugeDatenTP401_2MittelPunkteZyl(MessWerkzeug messTool)
    {
      DatenTchProbe401 data = new DatenTchProbe401();
      double radius;
      VISIPoint absoluterMittelpunkt1;
      VISIPoint absoluterMittelpunkt2;
      List<MesspunktVisi> tempMessPunkte = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt1, out radius, null, null, false, false).ToList();
      try
      {
        // The second bore pick receives the first bore's measuring height, scaled back by 0.001,
        // and the first bore's workpiece. Both bores are thus taken at one height on the same
        // part.
        tempMessPunkte.AddRange(myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt2, out radius, tempMessPunkte[0].Z_FlächenPunktRelInMillimeter * 0.001, tempMessPunkte[0].Werkstueck, false, false));
      }
      catch (Exception ex)
      {
        // If the second pick fails, every probe object collected so far is deleted. A failure in
        // any single delete is swallowed so the rest are still removed before the exception is
        // thrown on.
        foreach (var mp in tempMessPunkte)
        {
          try
          {
            mp.deleteTaster();
          }
          catch
          { }
        }
        throw ex;
      }
      data.Messpunkte = tempMessPunkte.ToList();
      data.MessHoehe = tempMessPunkte[0].Z_FlächenPunktRelInMillimeter;
      data.SichereHoehe = Math.Ceiling(tempMessPunkte[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      // The centre with the smaller X becomes centre 1. Centres are scaled by 1000 to match the
      // height values taken from the ...InMillimeter fields.
      if (absoluterMittelpunkt1.X <= absoluterMittelpunkt2.X)
      {
        data.XMitte1 = absoluterMittelpunkt1.X * 1000;
        data.YMitte1 = absoluterMittelpunkt1.Y * 1000;
        data.XMitte2 = absoluterMittelpunkt2.X * 1000;
        data.YMitte2 = absoluterMittelpunkt2.Y * 1000;
      }
      else
      {
        data.XMitte1 = absoluterMittelpunkt2.X * 1000;
        data.YMitte1 = absoluterMittelpunkt2.Y * 1000;
        data.XMitte2 = absoluterMittelpunkt1.X * 1000;
        data.YMitte2 = absoluterMittelpunkt1.Y * 1000;
      }

      // The preset rotation is 0 when the centres are farther apart in X than in Y, otherwise 90.
      // For example, centres (10, 20) and (60, 25) give dY 5 < dX 50, so the result is 0. An exact
      // tie gives 90.
      if (Math.Abs(data.YMitte2 - data.YMitte1) < Math.Abs(data.XMitte2 - data.XMitte1))
        data.VoreinstellungGrunddrehung = 0;
      else
        data.VoreinstellungGrunddrehung = 90;

      return data;
    }

    /// <summary>
    /// Same flow as the two-bore cycle, but with two studs. Each stud keeps its own diameter and
    /// measuring height, taken from its own centre's Z instead of from the first pick.
    /// </summary>
    private DatenTchProbe402 erzeugeDatenTP402_2MittelPunkteZylAussen(MessWerkzeug messTool)
    {
      DatenTchProbe402 data = new DatenTchProbe402(currentAnfahrweg);
      double radiusAußenzyl1;
      VISIPoint absoluterMittelpunkt1;
      double radiusAußenzyl2;
      VISIPoint absoluterMittelpunkt2;
      List<MesspunktVisi> tempMessPunkte = myPicker.PickDatenZapfen_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt1, out radiusAußenzyl1, null, false).ToList();
      try
      {
        // The second stud pick receives only the first stud's workpiece, not a height, so each
        // stud's height comes from its own pick.
        tempMessPunkte.AddRange(myPicker.PickDatenZapfen_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt2, out radiusAußenzyl2, tempMessPunkte[0].Werkstueck, false));
      }
      catch (Exception ex)
      {
        foreach (var mp in tempMessPunkte)
        {
          try
          {
            mp.deleteTaster();
          }
          catch
          { }
        }
        throw ex;
      }
      data.Messpunkte = tempMessPunkte;
      // Safe height is the first stud workpiece's Zmax rounded up, plus the safety distance.
      data.SichereHoehe = Math.Ceiling(tempMessPunkte[0].Werkstueck.Zmax) + currentSicherheitsAbstand;

      // The stud with the smaller X becomes stud 1. Its diameter and height move together with its
      // centre, so the three values for each stud stay paired after the swap.
      if (absoluterMittelpunkt1.X <= absoluterMittelpunkt2.X)
      {
        data.XMitte1 = absoluterMittelpunkt1.X * 1000;
        data.YMitte1 = absoluterMittelpunkt1.Y * 1000;
        // Diameter is twice the radius scaled by 1000. For example, a radius of 0.0125 gives
        // 0.0125 * 1000 * 2 = 25.
        data.DurchmesserZapfen1 = radiusAußenzyl1 * 1000 * 2;
        data.MessHoehe1 = absoluterMittelpunkt1.Z * 1000;

        data.XMitte2 = absoluterMittelpunkt2.X * 1000;
        data.YMitte2 = absoluterMittelpunkt2.Y * 1000;
        data.DurchmesserZapfen2 = radiusAußenzyl2 * 1000 * 2;
        data.MessHoehe2 = absoluterMittelpunkt2.Z * 1000;
      }
      else
      {
        data.XMitte1 = absoluterMittelpunkt2.X * 1000;
        data.YMitte1 = absoluterMittelpunkt2.Y * 1000;
        data.DurchmesserZapfen1 = radiusAußenzyl2 * 1000 * 2;
        data.MessHoehe1 = absoluterMittelpunkt2.Z * 1000;

        data.XMitte2 = absoluterMittelpunkt1.X * 1000;
        data.YMitte2 = absoluterMittelpunkt1.Y * 1000;
        data.DurchmesserZapfen2 = radiusAußenzyl1 * 1000 * 2;
        data.MessHoehe2 = absoluterMittelpunkt1.Z * 1000;
      }

      if (Math.Abs(data.YMitte2 - data.YMitte1) < Math.Abs(data.XMitte2 - data.XMitte1))
        data.VoreinstellungGrunddrehung = 0;
      else
        data.VoreinstellungGrunddrehung = 90;

      return data;
    }

    /// <summary>
    /// Mirrors the two-point line cycle, but stores the angle in BezugsWinkel. It also lets a
    /// normal dominated by Z switch the measurement to the Z axis after the X/Y handling.
    /// </summary>
    private DatenTchProbe403 erzeugeDatenTP403_2PunkteDrehachse(MessWerkzeug messTool)
    {
      DatenTchProbe403 data = new DatenTchProbe403(currentAnfahrweg);
      MesspunktVisi[] mpArray = myPicker.PickEinzelPunkte_HalteHöhe_ErzeugeTaster(messTool.myTaster, 2);
      data.Messpunkte = mpArray.ToList() ;
      data.SichereHoehe =  Math.Ceiling(mpArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = mpArray[0].Z_FlächenPunktRelInMillimeter;

      Exception NotSupported = new Exception("Ungültige Auswahl: Die beiden Punkte für 403 müssen auf einer Linie in X- oder Y-Richtung gewählt werden.");
      try 
      {
        if (Math.Abs(mpArray[0].X_NormVector_Rel) <= Math.Abs(mpArray[0].Y_NormVector_Rel))
        {
          data.MessAchse = (int)Achse.Y;
          // 0 for a line measured along Y, 90 for one measured along X, set in the same places as
          // the preset rotation of the two-point line cycle.
          data.BezugsWinkel = 0;
          if (Math.Round(mpArray[0].X_NormVector_Rel, 1) != Math.Round(mpArray[1].X_NormVector_Rel, 1))
          {
            throw NotSupported;
          }
          if (mpArray[0].X_FlächenPunktRelInMillimeter <= mpArray[1].X_FlächenPunktRelInMillimeter)
          {
            data.XPunkt1 = mpArray[0].X_FlächenPunktRelInMillimeter;
            data.YPunkt1 = mpArray[0].Y_FlächenPunktRelInMillimeter;
            data.XPunkt2 = mpArray[1].X_FlächenPunktRelInMillimeter;
            data.YPunkt2 = mpArray[1].Y_FlächenPunktRelInMillimeter;
          }
          else
          {
            data.XPunkt1 = mpArray[1].X_FlächenPunktRelInMillimeter;
            data.YPunkt1 = mpArray[1].Y_FlächenPunktRelInMillimeter;
            data.XPunkt2 = mpArray[0].X_FlächenPunktRelInMillimeter;
            data.YPunkt2 = mpArray[0].Y_FlächenPunktRelInMillimeter;
          }
          if (mpArray[0].Y_NormVector_Rel < 0)
          {
            data.VerfahrRichtung = 1;
          }
          else
          {
            data.VerfahrRichtung = -1;
          }
        }
        else if (Math.Abs(mpArray[0].Y_NormVector_Rel) <= Math.Abs(mpArray[0].X_NormVector_Rel))
        {
          data.MessAchse = (int)Achse.X;
          data.BezugsWinkel = 90;
          if (Math.Round(mpArray[0].Y_NormVector_Rel, 1) != Math.Round(mpArray[1].Y_NormVector_Rel, 1))
          {
            throw NotSupported;
          }
          if (mpArray[0].Y_FlächenPunktRelInMillimeter <= mpArray[1].Y_FlächenPunktRelInMillimeter)
          {
            data.XPunkt1 = mpArray[0].X_FlächenPunktRelInMillimeter;
            data.YPunkt1 = mpArray[0].Y_FlächenPunktRelInMillimeter;
            data.XPunkt2 = mpArray[1].X_FlächenPunktRelInMillimeter;
            data.YPunkt2 = mpArray[1].Y_FlächenPunktRelInMillimeter;
          }
          else
          {
            data.XPunkt1 = mpArray[1].X_FlächenPunktRelInMillimeter;
            data.YPunkt1 = mpArray[1].Y_FlächenPunktRelInMillimeter;
            data.XPunkt2 = mpArray[0].X_FlächenPunktRelInMillimeter;
            data.YPunkt2 = mpArray[0].Y_FlächenPunktRelInMillimeter;
          }
          if (mpArray[0].X_NormVector_Rel < 0)
          {
            data.VerfahrRichtung = 1;
          }
          else
          {
            data.VerfahrRichtung = -1;
          }
        }
        //Falls es doch in der Z-Achse ist.
        if (Math.Abs(mpArray[0].Z_NormVector_Rel) > Math.Abs(mpArray[0].X_NormVector_Rel) && Math.Abs(mpArray[0].Z_NormVector_Rel) > Math.Abs(mpArray[0].Y_NormVector_Rel))
        {
          // This check runs after the X/Y branch. A dominant Z normal keeps the points and angle
          // set there, but replaces the axis with Z and fixes the direction at -1.
          data.MessAchse = (int)Achse.Z;
          data.VerfahrRichtung = -1;
        }
      }
      catch (Exception)
      {
        foreach (var mp in mpArray)
        {
          mp.deleteTaster();
        }
        throw;
      }
      return data;
    }
    /// <summary>
    /// Two opposite points of a slot give its centre and width. The axis is chosen by which normal
    /// component of the first point is exactly zero. The centre is then passed through
    /// manipuliereBezugspunkt to get the stored reference value.
    /// </summary>
    private DatenTchProbe408 erzeugeDatenTP408_NuteInnen(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe408 data = new DatenTchProbe408(currentAnfahrweg);
      MesspunktVisi[] mpArray = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 2, false);

      data.Messpunkte = mpArray.ToList();

      data.SichereHoehe = Math.Ceiling(mpArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      // Centre on each axis is the smaller coordinate plus half the distance. For example, X 10
      // and 40 give x1 = 30, xMin = 10, centre 25. On the axis the face does not measure, the two
      // points differ little, so that centre stays near their shared value.
      var x1 = Math.Abs(mpArray[0].X_FlächenPunktRelInMillimeter - mpArray[1].X_FlächenPunktRelInMillimeter);
      var y1 = Math.Abs(mpArray[0].Y_FlächenPunktRelInMillimeter - mpArray[1].Y_FlächenPunktRelInMillimeter);
      var xMin = Math.Min(mpArray[0].X_FlächenPunktRelInMillimeter, mpArray[1].X_FlächenPunktRelInMillimeter);
      var yMin = Math.Min(mpArray[0].Y_FlächenPunktRelInMillimeter, mpArray[1].Y_FlächenPunktRelInMillimeter);
      data.XMitte1 = xMin + x1 * 0.5;
      data.YMitte1 = yMin + y1 * 0.5;
      data.MessHoehe = mpArray[0].Z_FlächenPunktRelInMillimeter;

      // The reference point is built from the slot centre and measuring height, so only one of its
      // coordinates ends up in BezugsPunkt405.
      var currentMP = new Punkt3D(data.XMitte1, data.YMitte1, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);

      // Exact zero tests, not tolerances. A normal like (0.0001, 1) fails both tests and falls
      // through to the exception.
      if (mpArray[0].X_NormVector_Rel == 0)
      {
        data.Nutenbreite = y1;
        data.MessAchse = (int)Achse.Y;
        data.BezugsPunkt405 = currentBezugsMP.Y;
      }
      else if (mpArray[0].Y_NormVector_Rel == 0)
      {
        data.Nutenbreite = x1;
        data.MessAchse = (int)Achse.X;
        data.BezugsPunkt405 = currentBezugsMP.X;
      }
      else
      {
        throw new Exception("Die Fläche ist nicht parallel zur X- oder Y-Achse");
      }

      return data;
    }

    /// <summary>
    /// Returns the point to store as the reference, following two global probe flags. If storing is
    /// off, it returns the origin. If storing is on without another coordinate system, it returns
    /// the point itself. If both are on, it maps the point into the project's first real workplane,
    /// but only when the current workplane is a table workplane.
    /// </summary>
    private Punkt3D manipuliereBezugspunkt(Punkt3D istPunkt, WorkPlaneKomponente myWorkplane)
    {
      // With storing switched off, the cycles get zero in their reference fields regardless of the
      // measured point.
      if (!globalConfigProbe.SpeichereIstWerteImBezugspunkt)
        return new Punkt3D(0, 0, 0);
      else if (globalConfigProbe.SpeichereIstWerteImBezugspunkt && !globalConfigProbe.SpeichereIstWerteInAnderemKoordinatensystem)
        return istPunkt;
      else if (globalConfigProbe.SpeichereIstWerteImBezugspunkt && globalConfigProbe.SpeichereIstWerteInAnderemKoordinatensystem)

      {
        // Only table-based workplanes are converted. Every other workplane type keeps the point in
        // its own coordinates.
        if (myWorkplane is WorkplaneAusTabelle)
        {
          var innerePlane = findeZielWorkplane();
          // No target workplane in the project: the point is returned unconverted instead of
          // failing.
          if (innerePlane == null)
          {
            return istPunkt;
          }
          // The matrix products work on a clone, not on istPunkt itself.
          var tmp = istPunkt.Clone();
          // The conversion runs in two steps: current workplane to absolute coordinates, then
          // absolute coordinates into the target workplane's system.
          var tmp2 = myWorkplane.MatrixAbfrageMeineKoordinatenInAbsolut * tmp;
          var retPun = innerePlane.MatrixAbfrageAbsoluteKoordinatenInMeinemSystem * tmp2;
          return retPun;
        }
        else
          return istPunkt;
      }
      return istPunkt;
    }

    /// <summary>
    /// Same as the inner-slot builder, but for a web, asking the picker for outer-side points and
    /// storing the distance as web width.
    /// </summary>
    private DatenTchProbe409 erzeugeDatenTP409_NuteAussen(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe409 data = new DatenTchProbe409(currentAnfahrweg);
      MesspunktVisi[] mpArray = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 2, true);

      data.Messpunkte = mpArray.ToList();
      data.SichereHoehe = Math.Ceiling(mpArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = mpArray[0].Z_FlächenPunktRelInMillimeter;
      var x1 = Math.Abs(mpArray[0].X_FlächenPunktRelInMillimeter - mpArray[1].X_FlächenPunktRelInMillimeter);
      var y1 = Math.Abs(mpArray[0].Y_FlächenPunktRelInMillimeter - mpArray[1].Y_FlächenPunktRelInMillimeter);
      var xMin = Math.Min(mpArray[0].X_FlächenPunktRelInMillimeter, mpArray[1].X_FlächenPunktRelInMillimeter);
      var yMin = Math.Min(mpArray[0].Y_FlächenPunktRelInMillimeter, mpArray[1].Y_FlächenPunktRelInMillimeter);
      data.XMitte1 = xMin + x1 * 0.5;
      data.YMitte1 = yMin + y1 * 0.5;

      var currentMP = new Punkt3D(data.XMitte1, data.YMitte1, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      // The same exact-zero tests on the first normal pick the axis. The width and reference
      // coordinate come from that axis.
      if (mpArray[0].X_NormVector_Rel == 0)
      {
        data.Stegbreite = y1;
        data.MessAchse = (int)Achse.Y;
        data.BezugsPunkt405 = currentBezugsMP.Y;
      }
      else if (mpArray[0].Y_NormVector_Rel == 0)
      {
        data.Stegbreite = x1;
        data.MessAchse = (int)Achse.X;
        data.BezugsPunkt405 = currentBezugsMP.X;
      }
      else
      {
        throw new Exception("Die Fläche ist nicht parallel zur X- oder Y-Achse");
      }

      return data;
    }
    /// <summary>
    /// Four points on an inner rectangle give its centre and both side lengths. The picker's order
    /// matters: points 0 and 2 span X, and points 1 and 3 span Y.
    /// </summary>
    private DatenTchProbe410 erzeugeDatenTP410_RechteckInnen(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe410 data = new DatenTchProbe410(currentAnfahrweg);
      var MesspunkteArray = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 4, false);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      // Only X of points 0 and 2 and only Y of points 1 and 3 are read. A picker order that puts
      // adjacent sides at 0 and 2 would yield wrong lengths.
      var x1 = Math.Abs(MesspunkteArray[0].X_FlächenPunktRelInMillimeter - MesspunkteArray[2].X_FlächenPunktRelInMillimeter);
      var y1 = Math.Abs(MesspunkteArray[1].Y_FlächenPunktRelInMillimeter - MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);
      var xMin = Math.Min(MesspunkteArray[0].X_FlächenPunktRelInMillimeter, MesspunkteArray[2].X_FlächenPunktRelInMillimeter);
      var yMin = Math.Min(MesspunkteArray[1].Y_FlächenPunktRelInMillimeter, MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);
      // For example, X values 10 and 70 and Y values 5 and 45 give sides 60 and 40, with centre
      // (40, 25).
      data.XMitte1 = xMin + x1 * 0.5;
      data.YMitte1 = yMin + y1 * 0.5;
      data.ErsteSeitenLaenge = x1;
      data.ZweiteSeitenLaenge = y1;

      var currentMP = new Punkt3D(data.XMitte1, data.YMitte1, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      // Both X and Y of the converted centre are stored, unlike the slot cycles, which keep one
      // coordinate.
      data.BezugsPunkt331 = currentBezugsMP.X;
      data.BezugsPunkt332 = currentBezugsMP.Y;

      return data;
    }
    /// <summary>
    /// Outer-rectangle counterpart of the previous builder, with the same point pairing and centre
    /// arithmetic, but asking the picker for outer sides.
    /// </summary>
    private DatenTchProbe411 erzeugeDatenTP411_RechteckAussen(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe411 data = new DatenTchProbe411(currentAnfahrweg);
      var MesspunkteArray = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 4, true);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      var x1 = Math.Abs(MesspunkteArray[0].X_FlächenPunktRelInMillimeter - MesspunkteArray[2].X_FlächenPunktRelInMillimeter);
      var y1 = Math.Abs(MesspunkteArray[1].Y_FlächenPunktRelInMillimeter - MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);
      var xMin = Math.Min(MesspunkteArray[0].X_FlächenPunktRelInMillimeter, MesspunkteArray[2].X_FlächenPunktRelInMillimeter);
      var yMin = Math.Min(MesspunkteArray[1].Y_FlächenPunktRelInMillimeter, MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);
      data.XMitte1 = xMin + x1 * 0.5;
      data.YMitte1 = yMin + y1 * 0.5;
      data.ErsteSeitenLaenge = x1;
      data.ZweiteSeitenLaenge = y1;

      var currentMP = new Punkt3D(data.XMitte1, data.YMitte1, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      data.BezugsPunkt331 = currentBezugsMP.X;
      data.BezugsPunkt332 = currentBezugsMP.Y;

      return data;
    }

    /// <summary>
    /// A single bore pick provides centre, radius and height. These are scaled by 1000 and the
    /// centre is converted to a reference point.
    /// </summary>
    private DatenTchProbe412 erzeugeDatenTP412_Bohrung(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe412 data = new DatenTchProbe412(currentAnfahrweg);
      double radiusBohrung;
      VISIPoint absoluterMittelpunkt;
      var MesspunkteArray = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt, out radiusBohrung, null, null, false, true);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      // Centre and height come from the picker's absolute centre point, not from a measuring
      // point's ...InMillimeter fields, so they are scaled by 1000 here.
      data.XMitte1 = absoluterMittelpunkt.X * 1000;
      data.YMitte1 = absoluterMittelpunkt.Y * 1000;
      data.MessHoehe = absoluterMittelpunkt.Z * 1000;
      // Nominal diameter from the picked radius, for example radius 0.01 gives 20.
      data.SollDurchmesser = radiusBohrung * 1000 * 2;
      var currentMP = new Punkt3D(data.XMitte1, data.YMitte1, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      data.BezugsPunkt331 = currentBezugsMP.X;
      data.BezugsPunkt332 = currentBezugsMP.Y;

      return data;
    }
    /// <summary>
    /// Stud counterpart of the bore builder. The same scaling applies, and the stud's centre gives
    /// the reference point.
    /// </summary>
    private DatenTchProbe413 erzeugeDatenTP413_Zapfen(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe413 data = new DatenTchProbe413(currentAnfahrweg);
      double radiusAußenzyl;
      VISIPoint absoluterMittelpunkt;
      var MesspunkteArray = myPicker.PickDatenZapfen_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt, out radiusAußenzyl, null, true);

      data.Messpunkte = MesspunkteArray.ToList(); ;
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.XMitte1 = absoluterMittelpunkt.X * 1000;
      data.YMitte1 = absoluterMittelpunkt.Y * 1000;
      data.MessHoehe = absoluterMittelpunkt.Z * 1000;
      data.SollDurchmesser = radiusAußenzyl * 1000 * 2;
      var currentMP = new Punkt3D(data.XMitte1, data.YMitte1, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      data.BezugsPunkt331 = currentBezugsMP.X;
      data.BezugsPunkt332 = currentBezugsMP.Y;

      return data;
    }
    /// <summary>
    /// Four points on two outer sides of a corner. Points 0 and 1 lie on one side and 2 and 3 on
    /// the other. The corner point is built from X of point 3 and Y of point 1.
    /// </summary>
    private DatenTchProbe414 erzeugeDatenTP414_4PunkteEckeAussen(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe414 data = new DatenTchProbe414(currentAnfahrweg);
      var MesspunkteArray = myPicker.PickPunkteGeprüft_EckeAußen2Seiten_ErzeugeTaster(messTool.myTaster);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      // Only the first point of each side is stored as a position. The second point of each side
      // contributes only to the distances below.
      data.XPunkt1 = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
      data.YPunkt1 = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
      data.XPunkt3 = MesspunkteArray[2].X_FlächenPunktRelInMillimeter;
      data.YPunkt3 = MesspunkteArray[2].Y_FlächenPunktRelInMillimeter;
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;

      // AbstandAchse1 is the X spread of the first side's points and AbstandAchse2 the Y spread of
      // the second side's points. For example, X 10 and 40 give 30.
      data.AbstandAchse1 = Math.Abs(MesspunkteArray[0].X_FlächenPunktRelInMillimeter - MesspunkteArray[1].X_FlächenPunktRelInMillimeter);
      data.AbstandAchse2 = Math.Abs(MesspunkteArray[2].Y_FlächenPunktRelInMillimeter - MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);

      // The corner combines the second side's X with the first side's Y. For example, point 1 at
      // (5, 80) and point 3 at (100, 12) give corner (100, 80).
      var currentMP = new Punkt3D(data.XPunkt3, data.YPunkt1, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      data.BezugsPunkt331 = currentBezugsMP.X;
      data.BezugsPunkt332 = currentBezugsMP.Y;

      return data;
    }
    /// <summary>
    /// Inner-corner variant. Besides positions and distances, it derives a corner number 1 to 4
    /// from the order in which the user placed the points on each side.
    /// </summary>
    private DatenTchProbe415 erzeugeDatenTP415_4PunkteEckeInnen(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe415 data = new DatenTchProbe415(currentAnfahrweg);
      var MesspunkteArray = myPicker.PickPunkteGeprüft_EckeInnen2Seiten_ErzeugeTaster(messTool.myTaster);
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;

      data.Messpunkte = MesspunkteArray.ToList();
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      // The corner point takes X from point index 2 and Y from point index 0, the reverse pairing
      // of the outer-corner cycle.
      data.XPunkt1 = MesspunkteArray[2].X_FlächenPunktRelInMillimeter;
      data.YPunkt1 = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;


      // Corner number from two comparisons. If x0 < x1 and y2 < y3, the corner is 1. If x0 < x1
      // only, it is 4. If y2 < y3 only, it is 2. If neither, it is 3. Equal coordinates count as
      // "not less".
      if (MesspunkteArray[0].X_FlächenPunktRelInMillimeter < MesspunkteArray[1].X_FlächenPunktRelInMillimeter)
      {
        if (MesspunkteArray[2].Y_FlächenPunktRelInMillimeter < MesspunkteArray[3].Y_FlächenPunktRelInMillimeter)
        {
          data.Ecke = 1;
        }
        else
        {
          data.Ecke = 4;
        }
      }
      else
      {
        if (MesspunkteArray[2].Y_FlächenPunktRelInMillimeter < MesspunkteArray[3].Y_FlächenPunktRelInMillimeter)
        {
          data.Ecke = 2;
        }
        else
        {
          data.Ecke = 3;
        }
      }
      // Distances are measured from the corner point. AbstandAchse1 is |x of point 2 - x of point
      // 1| and AbstandAchse2 is |y of point 0 - y of point 3|.
      data.AbstandAchse1 = Math.Abs(data.XPunkt1 - MesspunkteArray[1].X_FlächenPunktRelInMillimeter);
      data.AbstandAchse2 = Math.Abs(data.YPunkt1 - MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);

      var currentMP = new Punkt3D(data.XPunkt1, data.YPunkt1, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      data.BezugsPunkt331 = currentBezugsMP.X;
      data.BezugsPunkt332 = currentBezugsMP.Y;
      return data;
    }
    /// <summary>
    /// A single point that must face exactly along +Z. Only its Z, optionally converted, becomes
    /// the reference value.
    /// </summary>
    private DatenTchProbe417 erzeugeDatenTP417_1Punkt(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe417 data = new DatenTchProbe417(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickEinzelPunkte_ErzeugeTaster(messTool.myTaster, 1);
      // The normal's Z must equal 1 exactly. A slightly tilted or downward face is rejected, its
      // probe object deleted, and the user pointed to other cycles in the message.
      if (MesspunkteArray[0].Z_NormVector_Rel != 1)
      {
        foreach (var mp in MesspunkteArray)
        {
          mp.deleteTaster();
        }
        throw new Exception("Der Gewählte Punkt muss in der Tastsystem-Achse (Z) antastbar sein.\nGgf. kann statt G417 der Zyklus G419 oder G427 verwendet werden.");
      }
      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.X = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
      data.Y = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
      data.Z = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      var currentMP = new Punkt3D(data.X, data.Y, data.Z);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      // Only the Z coordinate of the converted point is kept.
      data.BezugsPunkt333 = currentBezugsMP.Z;

      return data;
    }
    /// <summary>
    /// Four bores are picked at a common height. Their centres are sorted into fixed corner slots.
    /// The reference point is the average of all four centres, converted through
    /// manipuliereBezugspunkt.
    /// </summary>
    private DatenTchProbe418 erzeugeDatenTP418_4PunkteZyl(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      DatenTchProbe418 data = new DatenTchProbe418();
      VISIPoint[] absoluterMittelpunkt = new VISIPoint[4];
      VISIPoint absoluterMittelpunkt2, absoluterMittelpunkt3, absoluterMittelpunkt4;
      var tempMessPunkte = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, data, out VISIPoint absoluterMittelpunkt1, out double radius, null, null, true, false).ToList();
      try
      {
        // Bores two to four reuse the first bore's height, scaled back by 0.001, and its
        // workpiece. A failure in any of them deletes every probe object collected so far.
        tempMessPunkte.AddRange(myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt2, out radius, tempMessPunkte[0].Z_FlächenPunktRelInMillimeter * 0.001, tempMessPunkte[0].Werkstueck, true, false));
        tempMessPunkte.AddRange(myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt3, out radius, tempMessPunkte[0].Z_FlächenPunktRelInMillimeter * 0.001, tempMessPunkte[0].Werkstueck, true, false));
        tempMessPunkte.AddRange(myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt4, out radius, tempMessPunkte[0].Z_FlächenPunktRelInMillimeter * 0.001, tempMessPunkte[0].Werkstueck, true, false));
      }
      catch (Exception ex)
      {
        foreach (var mp in tempMessPunkte)
        {
          try
          {
            mp.deleteTaster();
          }
          catch
          { }
        }
        throw ex;
      }
      data.Messpunkte = tempMessPunkte;
      data.SichereHoehe = Math.Ceiling(tempMessPunkte[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      // The four out-parameters are gathered into an array because sortiereMittelpunkte works on
      // an array.
      absoluterMittelpunkt[0] = absoluterMittelpunkt1;
      absoluterMittelpunkt[1] = absoluterMittelpunkt2;
      absoluterMittelpunkt[2] = absoluterMittelpunkt3;
      absoluterMittelpunkt[3] = absoluterMittelpunkt4;
      // After sorting, slot 0 is left with lower Y, 1 is right with lower Y, 2 is right with
      // higher Y, and 3 is left with higher Y.
      var sortedMittelpunkte = sortiereMittelpunkte(absoluterMittelpunkt);
      // These first values are replaced further down by the converted average centre.
      data.BezugsPunktX = sortedMittelpunkte[0].X * 1000;
      data.BezugsPunktY = sortedMittelpunkte[0].Y * 1000;
      data.XMitte1 = sortedMittelpunkte[0].X * 1000;
      data.YMitte1 = sortedMittelpunkte[0].Y * 1000;

      data.XMitte2 = sortedMittelpunkte[1].X * 1000;
      data.YMitte2 = sortedMittelpunkte[1].Y * 1000;

      data.XMitte3 = sortedMittelpunkte[2].X * 1000;
      data.YMitte3 = sortedMittelpunkte[2].Y * 1000;

      data.XMitte4 = sortedMittelpunkte[3].X * 1000;
      data.YMitte4 = sortedMittelpunkte[3].Y * 1000;

      // Measuring height is taken from the centre in slot 0, scaled by 1000.
      data.MessHoehe = sortedMittelpunkte[0].Z * 1000;
      // The average of the four centres: for example, centres at X 0, 100, 100, 0 and Y 0, 0, 50,
      // 50 give (50, 25).
      var xMitte = (data.XMitte1 + data.XMitte2 + data.XMitte3 + data.XMitte4) / 4;
      var yMitte = (data.YMitte1 + data.YMitte2 + data.YMitte3 + data.YMitte4) / 4;
      var currentMP = new Punkt3D(xMitte, yMitte, data.MessHoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);
      // The final reference values are the converted average, not the first centre.
      data.BezugsPunktX = currentBezugsMP.X;
      data.BezugsPunktY = currentBezugsMP.Y;

      return data;

    }
    /// <summary>
    /// Places each point into a corner slot by counting how many points lie strictly further in X
    /// and in Y. At least two further in X means left, and at least two further in Y means lower.
    /// The result always has four slots. With input that does not split two-and-two, a slot can be
    /// written twice and another left null.
    /// </summary>
    private VISIPoint[] sortiereMittelpunkte(VISIPoint[] relVISIMittelpunkte)
    {
      VISIPoint[] sortedMittelpunkte = new VISIPoint[4];

      for (int i = 0; i < relVISIMittelpunkte.Length; i++)
      {
        var currentMP = relVISIMittelpunkte[i];
        // Strict comparison. For the square (0,0), (10,0), (10,10), (0,10), point (0,0) has two
        // points with greater X, so it counts as left, and two with greater Y, so it lands in slot
        // 0.
        if (relVISIMittelpunkte.Where(mpv => mpv.X > currentMP.X).Count() >= 2)//Dann ist er auf der linken seite
        {
          // A left point with at least two points above it in Y is the lower-left point. Otherwise
          // it is upper-left and goes to slot 3.
          if (relVISIMittelpunkte.Where(mpv => mpv.Y > currentMP.Y).Count() >= 2)
          {
            sortedMittelpunkte[0] = currentMP;
          }
          else
          {
            sortedMittelpunkte[3] = currentMP;
          }
        }
        else//Dann ist er auf der rechten seite
        {
          // A right point with at least two points above it goes to slot 1, the lower-right. For
          // the square example, (10,0) lands here, and (10,10), with none above, lands in slot 2.
          if (relVISIMittelpunkte.Where(mpv => mpv.Y > currentMP.Y).Count() >= 2)
          {
            sortedMittelpunkte[1] = currentMP;
          }
          else
          {
            sortedMittelpunkte[2] = currentMP;
          }
        }
      }
      return sortedMittelpunkte;
    }

    /// <summary>
    /// A single point on a face perpendicular to exactly one axis. The face normal picks the
    /// measuring axis and that axis's converted reference coordinate. The sign of the normal sets
    /// the travel direction.
    /// </summary>
    private DatenTchProbe419 erzeugeDatenTP419_1PunktEinzelneAchse(MessWerkzeug messTool, WorkPlaneKomponente myWorkplane)
    {
      var data = new DatenTchProbe419(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickEinzelPunkte_ErzeugeTaster(messTool.myTaster, 1);
      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.X = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
      data.Y = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
      data.Messhoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;

      var currentMP = new Punkt3D(data.X, data.Y, data.Messhoehe);
      var currentBezugsMP = manipuliereBezugspunkt(currentMP, myWorkplane);

      // Exact tests: two normal components must be exactly zero and the third non-zero. A normal
      // like (0, 0.999, 0.01) matches no branch and is rejected.
      if (MesspunkteArray[0].X_NormVector_Rel == 0 && MesspunkteArray[0].Z_NormVector_Rel == 0 && MesspunkteArray[0].Y_NormVector_Rel != 0)
      {
        data.MessAchse = (int)Achse.Y;
        data.BezugsPunkt333 = currentBezugsMP.Y;
      }
      else if (MesspunkteArray[0].Y_NormVector_Rel == 0 && MesspunkteArray[0].Z_NormVector_Rel == 0 && MesspunkteArray[0].X_NormVector_Rel != 0)
      {
        data.MessAchse = (int)Achse.X;
        data.BezugsPunkt333 = currentBezugsMP.X;
      }
      else if (MesspunkteArray[0].Y_NormVector_Rel == 0 & MesspunkteArray[0].X_NormVector_Rel == 0 && MesspunkteArray[0].Z_NormVector_Rel != 0)
      {
        data.MessAchse = (int)Achse.Z;
        data.BezugsPunkt333 = currentBezugsMP.Z;
      }
      else
      {
        // Deletes the probe objects of all non-null points and ignores delete failures before the
        // exception reports that no axis-aligned face was chosen.
        foreach(var mp in MesspunkteArray.Where(mp => mp != null))
        {
          try
          {
            mp.deleteTaster();
          }
          catch
          { }
        }
        throw new Exception("Der Gewählte Punkt muss auf einer Fläche senkrecht zu einer der Koordinatenachsen befinden.");
      }

      // Any negative component gives +1, otherwise -1. For example, normal (0, -1, 0) gives +1, so
      // the probe travels against the normal.
      if (MesspunkteArray[0].X_NormVector_Rel < 0 || MesspunkteArray[0].Y_NormVector_Rel < 0 || MesspunkteArray[0].Z_NormVector_Rel < 0)
      {
        data.VerfahrRichtung = 1;
      }
      else
      {
        data.VerfahrRichtung = -1;
      }

      return data;
    }

    /// <summary>
    /// Two points on one face give a line along X or Y. Unlike cycle 400, the axis test allows a
    /// small tilt, while the two normals must match exactly, and the points are stored in click
    /// order.
    /// </summary>
    private DatenTchProbe420 erzeugeDatenTP420_2Punkte(MessWerkzeug messTool)
    {
      DatenTchProbe420 data = new DatenTchProbe420(currentAnfahrweg);
      MesspunktVisi[] mpArray = myPicker.PickEinzelPunkte_HalteHöhe_ErzeugeTaster(messTool.myTaster, 2);

      data.Messpunkte = mpArray.ToList();
      data.SichereHoehe = Math.Ceiling(mpArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      // No sorting: point 1 is the first point the user picked.
      data.XPunkt1 = mpArray[0].X_FlächenPunktRelInMillimeter;
      data.YPunkt1 = mpArray[0].Y_FlächenPunktRelInMillimeter;
      data.XPunkt2 = mpArray[1].X_FlächenPunktRelInMillimeter;
      data.YPunkt2 = mpArray[1].Y_FlächenPunktRelInMillimeter;
      data.MessHoehe = mpArray[0].Z_FlächenPunktRelInMillimeter;
      Exception NotSupported = new Exception("Ungültige Auswahl: Die beiden Punkte für 420 müssen auf einer Linie in X- oder Y-Richtung gewählt werden.");
      try
      {
        // The X component may be at most 1/50 of the Y component. For example, normal (0.01,
        // 0.9999) passes because 0.01 <= 0.019998, while (0.6, 0.8) fails here and in the X test,
        // and is rejected.
        if (Math.Abs(mpArray[0].X_NormVector_Rel) <= Math.Abs(mpArray[0].Y_NormVector_Rel / 50))
        {
          data.MessAchse = (int)Achse.Y;
          // Here the two normals must be exactly equal, not rounded as in cycles 400 and 403, so
          // points on separately computed faces must produce identical components.
          if (mpArray[0].X_NormVector_Rel != mpArray[1].X_NormVector_Rel)
          {
            throw NotSupported;
          }
          if (mpArray[0].Y_NormVector_Rel < 0)
          {
            data.VerfahrRichtung = 1;
          }
          else
          {
            data.VerfahrRichtung = -1;
          }
        }
        else if (Math.Abs(mpArray[0].Y_NormVector_Rel) <= Math.Abs(mpArray[0].X_NormVector_Rel / 50))
        {
          data.MessAchse = (int)Achse.X;
          if (mpArray[0].Y_NormVector_Rel != mpArray[1].Y_NormVector_Rel)
          {
            throw NotSupported;
          }
          if (mpArray[0].X_NormVector_Rel < 0)
          {
            data.VerfahrRichtung = 1;
          }
          else
          {
            data.VerfahrRichtung = -1;
          }
        }
        else
        {
          // Reached when neither component dominates by the factor 50. It is thrown inside the try
          // so both probe objects are deleted.
          throw NotSupported;
        }
      }
      catch (Exception)
      {
        foreach (var mp in mpArray)
        {
          mp.deleteTaster();

        }
        throw;
      }
      return data;
    }

    /// <summary>
    /// A bore gives centre, height and nominal diameter. The tolerance limits are the configured
    /// offsets for this cycle added to that diameter.
    /// </summary>
    private DatenTchProbe421 erzeugeDatenTP421_KreisInnen(MessWerkzeug messTool)
    {
      DatenTchProbe421 data = new DatenTchProbe421(currentAnfahrweg);
      double radiusBohrung;
      VISIPoint absoluterMittelpunkt;
      var MesspunkteArray = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt, out radiusBohrung, null, null, false, true);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.XMitte1 = absoluterMittelpunkt.X * 1000;
      data.YMitte1 = absoluterMittelpunkt.Y * 1000;
      data.MessHoehe = absoluterMittelpunkt.Z * 1000;
      data.SollDurchmesser = radiusBohrung * 1000 * 2;
      // For example, diameter 20 with a configured GroestMass of 0.05 gives 20.05, and a
      // KleinstMass of -0.05 gives 19.95. The limits are absolute sizes, not deviations.
      data.GroestMass = globalConfigProbe421.GroestMass + (radiusBohrung * 1000 * 2);
      data.KleinstMass = globalConfigProbe421.KleinstMass + (radiusBohrung * 1000 * 2);

      return data;
    }

    /// <summary>
    /// Stud counterpart of the bore-tolerance cycle, reading its offsets from the stud cycle's
    /// configuration.
    /// </summary>
    private DatenTchProbe422 erzeugeDatenTP422_KreisAussen(MessWerkzeug messTool)
    {
      DatenTchProbe422 data = new DatenTchProbe422(currentAnfahrweg);
      double radiusAußenzyl;
      VISIPoint absoluterMittelpunkt;
      var MesspunkteArray = myPicker.PickDatenZapfen_ErzeugeTaster(messTool.myTaster, data, out absoluterMittelpunkt, out radiusAußenzyl, null, true);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.XMitte1 = absoluterMittelpunkt.X * 1000;
      data.YMitte1 = absoluterMittelpunkt.Y * 1000;
      data.MessHoehe = absoluterMittelpunkt.Z * 1000;
      data.SollDurchmesser = radiusAußenzyl * 1000 * 2;
      data.GroestMass = globalConfigProbe422.GroestMass + (radiusAußenzyl * 1000 * 2);
      data.KleinstMass = globalConfigProbe422.KleinstMass + (radiusAußenzyl * 1000 * 2);

      return data;
    }

    /// <summary>
    /// Four rectangle points give both side lengths and the centre. Each length gets its own pair
    /// of tolerance limits from this cycle's configuration.
    /// </summary>
    private DatenTchProbe423 erzeugeDatenTP423_RechteckInnen(MessWerkzeug messTool)
    {
      DatenTchProbe423 data = new DatenTchProbe423(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 4, false);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;

      // Same pairing as the other rectangle cycles: points 0 and 2 span X, and points 1 and 3 span
      // Y.
      var x1 = Math.Abs(MesspunkteArray[0].X_FlächenPunktRelInMillimeter - MesspunkteArray[2].X_FlächenPunktRelInMillimeter);
      var y1 = Math.Abs(MesspunkteArray[1].Y_FlächenPunktRelInMillimeter - MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);
      data.ErsteSeitenLaenge = x1;
      data.ZweiteSeitenLaenge = y1;

      // Limit 1 belongs to the X length and limit 2 to the Y length. For example, x1 = 60 with
      // GroestMass1 0.1 gives 60.1.
      data.GroestMass1 = globalConfigProbe423.GroestMass1 + x1;
      data.KleinstMass1 = globalConfigProbe423.KleinstMass1 + x1;
      data.GroestMass2 = globalConfigProbe423.GroestMass2 + y1;
      data.KleinstMass2 = globalConfigProbe423.KleinstMass2 + y1;

      var xMin = Math.Min(MesspunkteArray[0].X_FlächenPunktRelInMillimeter, MesspunkteArray[2].X_FlächenPunktRelInMillimeter);
      var yMin = Math.Min(MesspunkteArray[1].Y_FlächenPunktRelInMillimeter, MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);
      data.XMitte1 = xMin + x1 * 0.5;
      data.YMitte1 = yMin + y1 * 0.5;

      return data;
    }

    /// <summary>
    /// Outer-rectangle counterpart with the same pairing, arithmetic and separate configured
    /// offsets.
    /// </summary>
    private DatenTchProbe424 erzeugeDatenTP424_RechteckAussen(MessWerkzeug messTool)
    {
      DatenTchProbe424 data = new DatenTchProbe424(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 4, true);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      
      var x1 = Math.Abs(MesspunkteArray[0].X_FlächenPunktRelInMillimeter - MesspunkteArray[2].X_FlächenPunktRelInMillimeter);
      var y1 = Math.Abs(MesspunkteArray[1].Y_FlächenPunktRelInMillimeter - MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);
      data.ErsteSeitenLaenge = x1;
      data.ZweiteSeitenLaenge = y1;

      data.GroestMass1 = globalConfigProbe424.GroestMass1 + x1;
      data.KleinstMass1 = globalConfigProbe424.KleinstMass1 + x1;
      data.GroestMass2 = globalConfigProbe424.GroestMass2 + y1;
      data.KleinstMass2 = globalConfigProbe424.KleinstMass2 + y1;

      var xMin = Math.Min(MesspunkteArray[0].X_FlächenPunktRelInMillimeter, MesspunkteArray[2].X_FlächenPunktRelInMillimeter);
      var yMin = Math.Min(MesspunkteArray[1].Y_FlächenPunktRelInMillimeter, MesspunkteArray[3].Y_FlächenPunktRelInMillimeter);
      data.XMitte1 = xMin + x1 * 0.5;
      data.YMitte1 = yMin + y1 * 0.5;

      return data;
    }

    /// <summary>
    /// Two points on opposite faces give an inner width. The start point is the midpoint on the
    /// measured axis and the first point's coordinate on the other axis. The signed offset between
    /// the points across the measured axis is stored as the offset for the second measurement.
    /// </summary>
    private DatenTchProbe425 erzeugeDatenTP425_BreiteInnen(MessWerkzeug messTool)
    {
      DatenTchProbe425 data = new DatenTchProbe425(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickPunkteGeprüft_RechteckNut_ErzeugeTaster(messTool.myTaster, 2, true);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      
      var x1 = Math.Abs(MesspunkteArray[0].X_FlächenPunktRelInMillimeter - MesspunkteArray[1].X_FlächenPunktRelInMillimeter);
      var y1 = Math.Abs(MesspunkteArray[0].Y_FlächenPunktRelInMillimeter - MesspunkteArray[1].Y_FlächenPunktRelInMillimeter);

      // Signed offsets, point 1 minus point 0, so the direction from the first to the second point
      // is kept.
      var xVersatz = MesspunkteArray[1].X_FlächenPunktRelInMillimeter - MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
      var yVersatz = MesspunkteArray[1].Y_FlächenPunktRelInMillimeter - MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;

      var xMin = Math.Min(MesspunkteArray[0].X_FlächenPunktRelInMillimeter, MesspunkteArray[1].X_FlächenPunktRelInMillimeter);
      var yMin = Math.Min(MesspunkteArray[0].Y_FlächenPunktRelInMillimeter, MesspunkteArray[1].Y_FlächenPunktRelInMillimeter);
      // A normal without a Y component means the faces face X. For example, X 10 and 50 with Y 5
      // and 8 give length 40, start (30, 5) and offset 3.
      if (MesspunkteArray[0].Y_NormVector_Rel == 0)
      {
        data.SollLaenge = x1;
        data.VersatzZweiteMessung = yVersatz;
        data.StartPunkteErsteAchse = xMin + x1 * 0.5;
        data.StartPunktZweiteAchse = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
        data.MessAchse = (int)Achse.X;
        data.GroestMass = globalConfigProbe425.GroestMass + x1;
        data.KleinstMass = globalConfigProbe425.KleinstMass + x1;
      }
      else if (MesspunkteArray[0].X_NormVector_Rel == 0)
      {
        data.SollLaenge = y1;
        data.VersatzZweiteMessung = xVersatz;
        data.StartPunkteErsteAchse = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
        data.StartPunktZweiteAchse = yMin + y1 * 0.5;
        data.MessAchse = (int)Achse.Y;
        data.GroestMass = globalConfigProbe425.GroestMass + y1;
        data.KleinstMass = globalConfigProbe425.KleinstMass + y1;
      }
      else
      {
        throw new Exception("Die Fläche ist nicht parallel zur X- oder Y-Achse");
      }
      return data;
    }

    /// <summary>
    /// Two points on opposite outer faces give a width. Both points are stored as they are, and the
    /// limits come from this cycle's configuration.
    /// </summary>
    private DatenTchProbe426 erzeugeDatenTP426_BreiteAussen(MessWerkzeug messTool)
    {
      DatenTchProbe426 data = new DatenTchProbe426(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickPunkteGeprüft_RechteckNut_ErzeugeTaster(messTool.myTaster, 2, false);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;

      var x1 = Math.Abs(MesspunkteArray[0].X_FlächenPunktRelInMillimeter - MesspunkteArray[1].X_FlächenPunktRelInMillimeter);
      var y1 = Math.Abs(MesspunkteArray[0].Y_FlächenPunktRelInMillimeter - MesspunkteArray[1].Y_FlächenPunktRelInMillimeter);

      var xMin = Math.Min(MesspunkteArray[0].X_FlächenPunktRelInMillimeter, MesspunkteArray[1].X_FlächenPunktRelInMillimeter);
      var yMin = Math.Min(MesspunkteArray[0].Y_FlächenPunktRelInMillimeter, MesspunkteArray[1].Y_FlächenPunktRelInMillimeter);

      // The exact-zero test on the first normal picks X or Y. Both branches store the same four
      // coordinates and differ only in length, axis and limits.
      if (MesspunkteArray[0].Y_NormVector_Rel == 0)
      {
        data.SollLaenge = x1;
        data.ErsterPunktErsteAchse = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
        data.ErsterPunktZweiteAchse = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
        data.ZweiterPunktErsteAchse = MesspunkteArray[1].X_FlächenPunktRelInMillimeter;
        data.ZweiterPunktZweiteAchse = MesspunkteArray[1].Y_FlächenPunktRelInMillimeter;
        data.MessAchse = (int)Achse.X;
        data.GroestMass = globalConfigProbe426.GroestMass + x1;
        data.KleinstMass = globalConfigProbe426.KleinstMass + x1;
      }
      else if (MesspunkteArray[0].X_NormVector_Rel == 0)
      {
        data.SollLaenge = y1;
        data.ErsterPunktErsteAchse = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
        data.ErsterPunktZweiteAchse = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
        data.ZweiterPunktErsteAchse = MesspunkteArray[1].X_FlächenPunktRelInMillimeter;
        data.ZweiterPunktZweiteAchse = MesspunkteArray[1].Y_FlächenPunktRelInMillimeter;
        data.MessAchse = (int)Achse.Y;
        data.GroestMass = globalConfigProbe426.GroestMass + y1;
        data.KleinstMass = globalConfigProbe426.KleinstMass + y1;
      }
      else
      {
        throw new Exception("Die Fläche ist nicht parallel zur X- oder Y-Achse");
      }
      return data;
    }

    /// <summary>
    /// A single point on an axis-aligned face. The face normal gives the axis and travel direction.
    /// The limits are configured offsets added to the point's own coordinate on that axis.
    /// </summary>
    private DatenTchProbe427 erzeugeDatenTP427_1PunktKoordinate(MessWerkzeug messTool)
    {
      DatenTchProbe427 data = new DatenTchProbe427(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickEinzelPunkte_ErzeugeTaster(messTool.myTaster, 1);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.MessHoehe = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;

      // Two normal components must be exactly zero and the third non-zero, as in the single-axis
      // cycle.
      if (MesspunkteArray[0].Y_NormVector_Rel == 0 & MesspunkteArray[0].Z_NormVector_Rel == 0 && MesspunkteArray[0].X_NormVector_Rel != 0)
      {
        data.ErsterPunktErsteAchse = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
        data.ErsterPunktZweiteAchse = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
        data.MessAchse = (int)Achse.X;
        if (MesspunkteArray[0].X_NormVector_Rel < 0)
        {
          data.VerfahrRichtung = 1;
        }
        else
        {
          data.VerfahrRichtung = -1;
        }
        // For example, the point at X 125 with GroestMass 0.02 gives 125.02.
        data.GroestMass = globalConfigProbe427.GroestMass + MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
        data.KleinstMass = globalConfigProbe427.KleinstMass + MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
      }
      else if (MesspunkteArray[0].X_NormVector_Rel == 0 && MesspunkteArray[0].Z_NormVector_Rel == 0 && MesspunkteArray[0].Y_NormVector_Rel != 0)
      {
        data.ErsterPunktErsteAchse = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
        data.ErsterPunktZweiteAchse = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
        data.MessAchse = (int)Achse.Y;
        if (MesspunkteArray[0].Y_NormVector_Rel < 0)
        {
          data.VerfahrRichtung = 1;
        }
        else
        {
          data.VerfahrRichtung = -1;
        }
        data.GroestMass = globalConfigProbe427.GroestMass + MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
        data.KleinstMass = globalConfigProbe427.KleinstMass + MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
      }
      else if (MesspunkteArray[0].X_NormVector_Rel == 0 && MesspunkteArray[0].Y_NormVector_Rel == 0 && MesspunkteArray[0].Z_NormVector_Rel != 0)
      {
        data.ErsterPunktErsteAchse = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
        data.ErsterPunktZweiteAchse = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
        data.MessAchse = (int)Achse.Z;
        if (MesspunkteArray[0].Z_NormVector_Rel < 0)
        {
          data.VerfahrRichtung = 1;
        }
        else
        {
          data.VerfahrRichtung = -1;
        }
        data.GroestMass = globalConfigProbe427.GroestMass + MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
        data.KleinstMass = globalConfigProbe427.KleinstMass + MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      }
      else
      {
        // No axis-aligned face: the probe objects of all non-null points are deleted, with
        // failures ignored, before the exception.
        foreach(var mp in MesspunkteArray.Where(mp=> mp != null))
        {
          try
          {
            mp.deleteTaster();
          }
          catch
          { }
        }
        throw new Exception("Der Gewählte Punkt muss auf einer Fläche senkrecht zu einer der Koordinatenachsen befinden.");
      }
      return data;
    }

    /// <summary>
    /// Three free points give a plane. All nine coordinates are stored in pick order without checks
    /// on axes or height.
    /// </summary>
    private DatenTchProbe431 erzeugeDatenTP431_3PunktEbene(MessWerkzeug messTool)
    {
      DatenTchProbe431 data = new DatenTchProbe431(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickEinzelPunkte_ErzeugeTaster(messTool.myTaster, 3);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.ErsterPunktErsteAchse = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
      data.ErsterPunktZweiteAchse = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
      data.ErsterPunktDritteAchse = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      data.ZweiterPunktErsteAchse = MesspunkteArray[1].X_FlächenPunktRelInMillimeter;
      data.ZweiterPunktZweiteAchse = MesspunkteArray[1].Y_FlächenPunktRelInMillimeter;
      data.ZweiterPunktDritteAchse = MesspunkteArray[1].Z_FlächenPunktRelInMillimeter;
      data.DritterPunktErsteAchse = MesspunkteArray[2].X_FlächenPunktRelInMillimeter;
      data.DritterPunktZweiteAchse = MesspunkteArray[2].Y_FlächenPunktRelInMillimeter;
      data.DritterPunktDritteAchse = MesspunkteArray[2].Z_FlächenPunktRelInMillimeter;
      return data;
    }

    /// <summary>
    /// One free point for a 3D measurement. Its position and all three normal components are stored
    /// unchanged, with no axis check.
    /// </summary>
    private DatenTchProbe444 erzeugeDatenTP444_1PunktFuer3D(MessWerkzeug messTool)
    {
      DatenTchProbe444 data = new DatenTchProbe444(currentAnfahrweg);
      MesspunktVisi[] MesspunkteArray = myPicker.PickEinzelPunkte_ErzeugeTaster(messTool.myTaster, 1);

      data.Messpunkte = MesspunkteArray.ToList();
      data.SichereHoehe = Math.Ceiling(MesspunkteArray[0].Werkstueck.Zmax) + currentSicherheitsAbstand;
      data.XersteAchse = MesspunkteArray[0].X_FlächenPunktRelInMillimeter;
      data.YersteAchse = MesspunkteArray[0].Y_FlächenPunktRelInMillimeter;
      data.ZersteAchse = MesspunkteArray[0].Z_FlächenPunktRelInMillimeter;
      // The normal components go into the data object in X, Y, Z order as main axis, secondary
      // axis and tool axis.
      data.NormaleHauptAchse = MesspunkteArray[0].X_NormVector_Rel;
      data.NormaleNebenAchse = MesspunkteArray[0].Y_NormVector_Rel;
      data.NormaleWkzgAchse = MesspunkteArray[0].Z_NormVector_Rel;
      return data;
    }
    #endregion
    /// <summary>
    /// The target for coordinate conversion is the project's first real workplane. A null result
    /// makes manipuliereBezugspunkt keep the point unconverted.
    /// </summary>
    WorkPlaneKomponente findeZielWorkplane()
    {
      return currentProjekt.ErsteEchteWorkplane;
    }
  }
}
