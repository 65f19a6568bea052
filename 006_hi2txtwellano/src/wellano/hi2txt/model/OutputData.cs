namespace hi2txt.wellano.hi2txt.model
{
	/// <summary>
	/// What an output description holds: a field or a table.
	/// </summary>
	public interface OutputData
	{
	}
}
