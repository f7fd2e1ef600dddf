/*
 * Builds the metadata record that pairs a scenery object type with the lowest simulator version it
 * is available in and with how many times it may appear under a parent. New turns the type into a
 * minimum version through a string switch, then passes that version, along with the caller's min
 * and max, to the FSObjectMetaData constructor. Most types map to FS9, and a small set map to FSX.
 * The class keeps no state, so calls can happen in any order.
 */
using System;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Common
{
	/// <summary>
	/// A collection of static methods for easily creating new SceneryObject metadata definitions
	/// <code>
	/// .</code>
	/// </summary>
	public static class MetaDataFactory
	{
		/// <summary>
		/// Creates a new metadata object
		/// </summary>
		/// <param name="type">The <see cref="SceneryObjectType"/> to create</param>
		/// <param name="min">minimum occurances of this item in a parent collection</param>
		/// <param name="max">maximum occurances of this item in a parent collection. Use -1 for unlimited</param>
		/// <returns>An <see cref="FSObjectMetaData"/> object with its properties all initialized with supplied values</returns>
		public static FSObjectMetaData New (SceneryObjectType type, int min, int max)
		{
			// Every case sets minimumVersion to either FS9 or FSX. The value is passed unchanged into
			// FSObjectMetaData.
			int minimumVersion = 0;

			// The switch compares the enum's name as a string, so renaming an enum member breaks
			// the match. A type that is not listed throws instead of receiving a default minimumVersion.
			switch (type.ToString())
			{
				// A string switch compares ordinally and is case-sensitive, so each label must
				// match the enum member's spelling exactly. A member named differently, even only
				// by letter case, falls through to the default throw.
				case "SceneryFile": 
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Airport": 
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Vor":
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Ndb" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Marker" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Boundary" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Waypoint":
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Geopol" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "ExclusionRectangle" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "ModelData" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TimeZone" :
					// TimeZone is one of the types that get FSX instead of FS9.
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "SceneryObject" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Beacon" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Effect" :
					minimumVersion = (int)FSVersion.FS9;
					break;
                // ExtrusionBridge and the other entries set to FSX are the exceptions to the usual
                // FS9.
                case "ExtrusionBridge":
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "GenericBuilding" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "FlatRoofBuilding" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "SlantRoofBuilding" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "PeakedRoofBuilding" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "RidgeRoofBuilding" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "PyramidalBuilding" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "MultiSidedBuilding" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "LibraryObject" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Trigger" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "FuelTrigger" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "WeatherTrigger" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "AttachedObject" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Windsock" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Runway" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Helipad" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Start" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Com" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "BiasXYZ" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				// Jetway, BlastFence, BoundaryFence and Background form a run of FSX entries,
				// while the airport entries just before them, such as Runway, Helipad, Start and
				// Com, map to FS9.
				case "Jetway" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "BlastFence" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "BoundaryFence" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "Background" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				// All four delete records map to FS9. Adding another delete type to the enum
				// without a matching label here makes New throw for it.
				case "DeleteAirport" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "DeleteRunway" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "DeleteStart" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "DeleteFrequency" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Tower" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				// Tower and TowerObject are separate labels with different results: Tower maps to
				// FS9 and TowerObject maps to FSX. Merging them would change the minimum version
				// of one of them.
				case "TowerObject" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "Services" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "OffsetThreshold" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "BlastPad" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Overrun" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "ApproachLights" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Vasi" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Ils" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "GlideSlope" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				// "DME" is written in capitals while neighbours such as "Ils" and "Vasi" are not.
				// Each label follows the enum's own spelling, because ToString returns the member
				// name unchanged.
				case "DME" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "VisualModel" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "RunwayStart" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "RunwayMarkings" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "RunwayAlias" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "RunwayLights" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Approach" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "ApproachLeg" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "MissedApproachLeg" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Transition" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TransitionLeg" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "DmeArc" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				// The singular and plural taxiway types each need their own label, for example
				// TaxiwayPoints and TaxiwayPoint. A collection type and its element type do not
				// share a case.
				case "TaxiwayPoints" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwayPoint" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwayParkings" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwayParking" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwayName" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwayNames" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwayPaths" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwayPath" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwaySigns" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "TaxiwaySign" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Apron" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Vertex" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "BiasVertex" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "ApronEdgeLights":
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "EdgeLights" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Route" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				// AltitudeSampleLocation, PolylineObjectPlacement, PolylinePoint and BankShear
				// close out the FSX entries. Counting these with TimeZone, ExtrusionBridge,
				// Jetway, BlastFence, BoundaryFence, Background and TowerObject gives eleven types
				// that map to FSX.
				case "AltitudeSampleLocation" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "PolylineObjectPlacement" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "PolylinePoint" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "BankShear" :
					minimumVersion = (int)FSVersion.FSX;
					break;
				case "BoundaryStart" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Arc" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Line" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Circle" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				case "Origin" :
					minimumVersion = (int)FSVersion.FS9;
					break;
				// An integer cast to SceneryObjectType that matches no defined member formats as
				// its number, for example "999". That string matches no label, so it lands here.
				// The exception is a plain System.Exception rather than an ArgumentException, and
				// it names the type by the same ToString text.
				default: 
					throw new Exception(string.Format("Object type {0} not recognized.  It may not be implemented in this build.",type));
			}
			// The arguments go in the order type, minimumVersion, min, max. Neither min nor max is
			// checked here. For example, New(SceneryObjectType.Vertex, 3, -1) gives min 3, max -1
			// and minimumVersion FS9.
			return new FSObjectMetaData(type, minimumVersion, min, max);
		}
	}
}
