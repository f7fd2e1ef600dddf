using System;
using System.Collections.Generic;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
	/// <summary>
	/// Code for sorting SceneryObject objects.  Use like any other IComparer class
	/// <code>
	/// .</code>
	/// </summary>
	public class SceneryObjectComparer : System.Collections.IComparer
	{
		/// <summary>
		/// The type of comparison to use
		/// </summary>
		public enum ComparisonType
		{
			/// <summary>
			/// Sort using the default <see cref="SceneryBase.Name"/> value
			/// </summary>
			Alpha,
			/// <summary>
			/// Sort using the <see cref="SceneryBase.Offset"/> property
			/// </summary>
			Offset
		}

		private ComparisonType comparisonType;

		/// <summary>
		/// The type of comparison to perform
		/// </summary>
		public ComparisonType CompareType
		{
			get { return comparisonType; }
			set { comparisonType = value; }
		}
		#region IComparer Members

		/// <summary>
		/// Called by sort engine to perform object comparisions
		/// </summary>
		/// <param name="x">some SceneryObject</param>
		/// <param name="y">another SceneryObject</param>
		/// <returns>a value indicating the result of the comparision using SceneryBase.CompareTo</returns>
		public int Compare(object x, object y)
		{
			SceneryBase sceneryObject1, sceneryObject2;

			// Both arguments must be SceneryBase; anything else, including null, throws
			// ArgumentException.
			if (x is SceneryBase)
				sceneryObject1 = x as SceneryBase;
			else
				throw new ArgumentException("Object is not of type SceneryBase");

			if (y is SceneryBase)
				sceneryObject2 = y as SceneryBase;
			else
				throw new ArgumentException("Object is not of type SceneryBase");

			// Whether objects are ordered by name or by offset depends on the current CompareType,
			// which defaults to Alpha.
			return sceneryObject1.CompareTo(sceneryObject2, this.comparisonType);
		}

		#endregion
	}
}
