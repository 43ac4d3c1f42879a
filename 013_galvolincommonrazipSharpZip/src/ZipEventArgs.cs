/*
 * Event payloads for zip operations: a base class carrying a name, and a progress variant adding
 * byte counts and a percentage.
 */
using System;

namespace galvolin.common.razip.SharpZip
{
	public class ZipProgressEventArgs : ZipEventArgs
	{
		public long Processed { get; private set; }
		public long Total { get; private set; }
		public double Percentage { get; private set; }
		
		public ZipProgressEventArgs(string name, long processed, long total) : base(name)
		{
			this.Processed = processed;
			this.Total = total;
			
			// A total of zero or less gives 0; 4096 of 16384 gives 25.
			this.Percentage = this.Total > 0 ? (double)this.Processed / this.Total * 100 : 0;
		}
	}
	
	public class ZipEventArgs : EventArgs
	{
		public string Name { get; private set; }
		
		public ZipEventArgs(string name)
		{
			this.Name = name;
		}
	}
}
