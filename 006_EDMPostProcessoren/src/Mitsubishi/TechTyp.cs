/*
 * Numbers the four machining stages from roughing (1) to polishing (4), the same order
 * LogEle.AlleExemplare uses.
 */
namespace EDM_PostProcessoren.Mitsubishi
{
	internal enum TechTyp		
	{		
		Schruppen = 1,
		Vorschlichten = 2,
		Schlichten = 3,
		Polieren = 4
	}
}
