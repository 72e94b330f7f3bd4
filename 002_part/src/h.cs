/*
 * ThreadBoundOperation stores its constructor argument as its state and records the creating
 * thread's managed id, while CursorState rebuilds its position and offset from a CursorSnapshot.
 */
using System.Threading;

internal static class OperationHost
{
	internal sealed class ThreadBoundOperation : ListenerBase<int>, ICancelable, IResult<int>, IRefresh, IExecutable
	{
		private int state;

		private int current;

		private int initialThreadId;

		private int step;

		public int Tag;

		[System.Diagnostics.DebuggerHidden]
		public ThreadBoundOperation(int a)
		{
			state = a;
			initialThreadId = Thread.CurrentThread.ManagedThreadId;
		}
	}
}

internal struct CursorState
{
	public struct CursorSnapshot
	{
		public PositionRecord.PositionItem Record;

		public int Index;
	}

	public PositionRecord Position;

	public int Offset;

	internal void Flush(ref CursorSnapshot a)
	{
		a.axw();
	}

	internal void LoadFromState(ref CursorSnapshot a)
	{
		// Position starts from its default value before ely reads the snapshot's record into it by
		// reference.
		Position = default(PositionRecord);
		Position.ely(ref a.Record);
		Offset = a.Index;
	}
}
