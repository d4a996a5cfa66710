/*
 * Holds the orientation choice plus a flag that ActualSizePageScaling turns into an extra rotation
 * shift of two. New instances default to Auto and unrotated, and the copy constructor duplicates
 * both fields.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ceTe.BelleTor.Printing
{
	public class PageOrientation
	{
		private OrientationType type;

		private bool rotated;

		public OrientationType Type
		{
			get
			{
				return this.type;
			}
			set
			{
				this.type = value;
			}
		}

		public bool Rotated
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.rotated;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				this.rotated = value;
			}
		}

		internal PageOrientation(PageOrientation orientation)
		{
			this.type = orientation.type;
			this.rotated = orientation.rotated;
		}

		internal PageOrientation()
		{
			this.type = OrientationType.Auto;
			this.rotated = false;
		}
	}
}
