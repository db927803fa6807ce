namespace ZalbeRex.Dialog.DlgInsertDetail
{
	/// <summary>
	/// StructForSelect.ISZero, sent as the @ISZero bit of the insert-dialog queries. The other
	/// callers pass the plain value 0 for the same choice.
	/// </summary>
	public enum ZeroFlag
	{
		DontShowZero = 0,
		ShowZero = 1
	}

	/// <summary>
	/// StructForSelect.ISLike, sent as the @ISLike bit. The other callers pass 1 to match codes by
	/// LIKE.
	/// </summary>
	public enum LikeFlag
	{
		NotLike = 0,
		Like = 1
	}
}
