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
			// Every case sets size to either 9 or 10. The value is passed unchanged into
			// FSObjectMetaData.
			int size = 0;

			// The switch compares the enum's name as a string, so renaming an enum member breaks
			// the match. A type that is not listed throws instead of receiving a default size.
			switch (type.ToString())
			{
				case "SceneryFile": 
					size = 9;
					break;
				case "Airport": 
					size = 9;
					break;
				case "Vor":
					size = 9;
					break;
				case "Ndb" :
					size = 9;
					break;
				case "Marker" :
					size = 9;
					break;
				case "Boundary" :
					size = 9;
					break;
				case "Waypoint":
					size = 9;
					break;
				case "Geopol" :
					size = 9;
					break;
				case "ExclusionRectangle" :
					size = 9;
					break;
				case "ModelData" :
					size = 9;
					break;
				case "TimeZone" :
					// TimeZone is one of the types that get 10 instead of 9.
					size = 10;
					break;
				case "SceneryObject" :
					size = 9;
					break;
				case "Beacon" :
					size = 9;
					break;
				case "Effect" :
					size = 9;
					break;
                // ExtrusionBridge and the other entries set to 10 are the exceptions to the usual
                // 9.
                case "ExtrusionBridge":
					size = 10;
					break;
				case "GenericBuilding" :
					size = 9;
					break;
				case "FlatRoofBuilding" :
					size = 9;
					break;
				case "SlantRoofBuilding" :
					size = 9;
					break;
				case "PeakedRoofBuilding" :
					size = 9;
					break;
				case "RidgeRoofBuilding" :
					size = 9;
					break;
				case "PyramidalBuilding" :
					size = 9;
					break;
				case "MultiSidedBuilding" :
					size = 9;
					break;
				case "LibraryObject" :
					size = 9;
					break;
				case "Trigger" :
					size = 9;
					break;
				case "FuelTrigger" :
					size = 9;
					break;
				case "WeatherTrigger" :
					size = 9;
					break;
				case "AttachedObject" :
					size = 9;
					break;
				case "Windsock" :
					size = 9;
					break;
				case "Runway" :
					size = 9;
					break;
				case "Helipad" :
					size = 9;
					break;
				case "Start" :
					size = 9;
					break;
				case "Com" :
					size = 9;
					break;
				case "BiasXYZ" :
					size = 9;
					break;
				case "Jetway" :
					size = 10;
					break;
				case "BlastFence" :
					size = 10;
					break;
				case "BoundaryFence" :
					size = 10;
					break;
				case "Background" :
					size = 10;
					break;
				case "DeleteAirport" :
					size = 9;
					break;
				case "DeleteRunway" :
					size = 9;
					break;
				case "DeleteStart" :
					size = 9;
					break;
				case "DeleteFrequency" :
					size = 9;
					break;
				case "Tower" :
					size = 9;
					break;
				case "TowerObject" :
					size = 10;
					break;
				case "Services" :
					size = 9;
					break;
				case "OffsetThreshold" :
					size = 9;
					break;
				case "BlastPad" :
					size = 9;
					break;
				case "Overrun" :
					size = 9;
					break;
				case "ApproachLights" :
					size = 9;
					break;
				case "Vasi" :
					size = 9;
					break;
				case "Ils" :
					size = 9;
					break;
				case "GlideSlope" :
					size = 9;
					break;
				case "DME" :
					size = 9;
					break;
				case "VisualModel" :
					size = 9;
					break;
				case "RunwayStart" :
					size = 9;
					break;
				case "RunwayMarkings" :
					size = 9;
					break;
				case "RunwayAlias" :
					size = 9;
					break;
				case "RunwayLights" :
					size = 9;
					break;
				case "Approach" :
					size = 9;
					break;
				case "ApproachLeg" :
					size = 9;
					break;
				case "MissedApproachLeg" :
					size = 9;
					break;
				case "Transition" :
					size = 9;
					break;
				case "TransitionLeg" :
					size = 9;
					break;
				case "DmeArc" :
					size = 9;
					break;
				case "TaxiwayPoints" :
					size = 9;
					break;
				case "TaxiwayPoint" :
					size = 9;
					break;
				case "TaxiwayParkings" :
					size = 9;
					break;
				case "TaxiwayParking" :
					size = 9;
					break;
				case "TaxiwayName" :
					size = 9;
					break;
				case "TaxiwayNames" :
					size = 9;
					break;
				case "TaxiwayPaths" :
					size = 9;
					break;
				case "TaxiwayPath" :
					size = 9;
					break;
				case "TaxiwaySigns" :
					size = 9;
					break;
				case "TaxiwaySign" :
					size = 9;
					break;
				case "Apron" :
					size = 9;
					break;
				case "Vertex" :
					size = 9;
					break;
				case "BiasVertex" :
					size = 9;
					break;
				case "ApronEdgeLights":
					size = 9;
					break;
				case "EdgeLights" :
					size = 9;
					break;
				case "Route" :
					size = 9;
					break;
				case "AltitudeSampleLocation" :
					size = 10;
					break;
				case "PolylineObjectPlacement" :
					size = 10;
					break;
				case "PolylinePoint" :
					size = 10;
					break;
				case "BankShear" :
					size = 10;
					break;
				case "BoundaryStart" :
					size = 9;
					break;
				case "Arc" :
					size = 9;
					break;
				case "Line" :
					size = 9;
					break;
				case "Circle" :
					size = 9;
					break;
				case "Origin" :
					size = 9;
					break;
				// Unlisted types throw, so every new SceneryObjectType needs a case here before
				// MetaDataFactory.New is called with it.
				default: 
					throw new Exception(string.Format("Object type {0} not recognized.  It may not be implemented in this build.",type));
			}
			// min and max are passed through unchecked; a max of -1 means unlimited.
			return new FSObjectMetaData(type, size, min, max);
		}
	}
}
