namespace Earth.Beam
{
	/// <summary>
	/// One beam bar annotation as BeamJin.Extract cuts it: type letter, data text and separator.
	/// </summary>
	public struct BeamJinFormat
	{
		public char BT;
		public string Data;
		public string Sep;
	}
}
