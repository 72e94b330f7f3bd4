using ASFrame.Extensions;
using System;
using System.IO;
using System.Linq;

namespace SellaVia.Data.Update
{
	/// <summary>
	/// Provides an implementation of type <see cref="IResultUpdateProcess"/>.
	/// </summary>
	public sealed class ResultUpdateProcess : IResultUpdateProcess
	{
		private readonly IOutdatedPositionProvider m_outdatedPositionProvider;
		private readonly IOutdatedPositionSurvey m_outdatedPositionResultSurvey;
		private readonly IViewController m_viewController;
		private readonly IOutdatedPositionUpdateProgress m_updateProgress;
		private readonly IUpdatedPositionApplyProgress m_applyProgress;

		/// <summary>
		/// Creates a new instance of type <see cref="ResultUpdateProcess"/>.
		/// </summary>
		/// <param name="outdatedPositionProvider"></param>
		/// <param name="outdatedPositionResultSurvey"></param>
		/// <param name="viewController"></param>
		/// <param name="updateProgress"></param>
		/// <param name="applyProgress"></param>
		public ResultUpdateProcess(
			IOutdatedPositionProvider outdatedPositionProvider,
			IOutdatedPositionSurvey outdatedPositionResultSurvey,
			IViewController viewController,
			IOutdatedPositionUpdateProgress updateProgress,
			IUpdatedPositionApplyProgress applyProgress)
		{
			m_outdatedPositionProvider = GuardExtensions.ThrowIfNull(() => outdatedPositionProvider);
			m_outdatedPositionResultSurvey = GuardExtensions.ThrowIfNull(() => outdatedPositionResultSurvey);
			m_viewController = GuardExtensions.ThrowIfNull(() => viewController);
			m_updateProgress = GuardExtensions.ThrowIfNull(() => updateProgress);
			m_applyProgress = GuardExtensions.ThrowIfNull(() => applyProgress);
		}

		/// <inheritdoc/>
		public void Start(StructureData data)
		{
			var rootComponent = data.ThrowIfNull("data").RootComponent;
			var outdatedPositions = m_outdatedPositionProvider.ProvideFrom(rootComponent);
			// The overview is shown only when something is outdated; a false answer from it
			// cancels the whole update.
			if (outdatedPositions.Any() && m_viewController.ShowOverview(outdatedPositions))
			{
				var updateProgressView = m_viewController.CreateUpdateProgressView(outdatedPositions);
				// The task is started before the view is shown so the reporter can receive
				// progress while the view is open.
				var updateProcessTask = m_updateProgress.StartAsync(outdatedPositions, updateProgressView.Reporter);
				updateProgressView.Show(true);
				// After the view closes the call blocks until the update finishes, because its
				// summary is needed to apply changes.
				if (!updateProcessTask.IsCompleted)
				{
					updateProcessTask.Wait();
				}
				var updateProgressSummary = updateProcessTask.Result;
				// The updated positions are swapped into the structure before data.Update runs, so
				// Update sees the new positions.
				m_applyProgress.Apply(updateProgressSummary);
				data.Update();
				// create a backup in case something went wrong
				if (updateProgressSummary != null && updateProgressSummary.UpdatedPositions.Count() > 0)
				{
					// The backup is taken only when at least one position was updated.
					CreateBackupFile(data);
				}
			}
		}

		private void CreateBackupFile(StructureData data)
		{
			// Without an existing file there is nothing to copy, so no backup is made.
			if (!File.Exists(data.FileName))
			{
				return;
			}

			try
			{
				// An existing backup is overwritten, so only the latest copy is kept; any copy
				// failure is swallowed.
				File.Copy(data.FileName, data.FileName + ".bak", overwrite: true);
			}
			catch
			{
				// ignore - we only try to make a backup - but if it fails it is not critical
			}
		}
	}
}
