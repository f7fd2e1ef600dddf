/*
 * Tracks how many instances of a scenery object type exist against a minimum and maximum
 * occurrence count, and also stores a minimum version. Increment and Decrement change the count by
 * one and throw OverflowException rather than leave that range; a maximum of -1 means there is no
 * upper limit.
 */
using System;
using WelnoVex.Flightsim.Enumerations;


namespace WelnoVex.Flightsim.Types
{
	public class FSObjectMetaData
	{
		private SceneryObjectType	type;
		private int					minimumVersion;
		private int					minOccurs;
		private int					maxOccurs;
		private int					count;


		public FSObjectMetaData(SceneryObjectType type, int minimumVersion, int min, int max)
		{
			this.type = type;
			this.minimumVersion = minimumVersion;
			this.minOccurs = min;
			this.maxOccurs = max;
		}

		public void Increment()
		{
			// For example, with a maximum of 2 and a count of 2, this throws and the count stays
			// at 2.
			if(maxOccurs != -1 && count + 1 > maxOccurs)
			{
				throw new OverflowException("Exceeded maximum occurs");
			}
			count++;
		}

		public void Decrement()
		{
			// The count starts at zero whatever the minimum is, so with minOccurs 1 any Decrement
			// throws until the count has been raised to at least 2.
			if(count - 1 < minOccurs)
			{
				throw new OverflowException("Below minimum occurs");
			}
			count--;
		}

		public string Type
		{
			get{ return this.type.ToString(); }
		}

		public int MinimumVersion
		{
			get{ return this.minimumVersion; }
		}

		public int MinOccurs
		{
			get{ return this.minOccurs; }
		}

		public int MaxOccurs
		{
			get{ return this.maxOccurs; }
		}

		public int Count
		{
			get{ return this.count; }
		}
	}
}
