/*
 * Clamps a comparable value to inclusive bounds: 15.Clamp(0, 10) gives 10.
 */
using System;

namespace AlbeRia {
	public static class MathExtensions {
		public static T Clamp<T>(this T val, T min, T max) where T : IComparable<T> {
			if (val.CompareTo(min) < 0) return min;
			else if (val.CompareTo(max) > 0) return max;
			else return val;
		}
	}
}
