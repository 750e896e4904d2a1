/*
 * Hosts a SlideShow control and drives it from the window's buttons, check boxes and text boxes.
 * On load it gives the control five images, each with its own sliding effect. The ImageChanged
 * event updates a position counter. Check box handlers copy each box's state to one display
 * option, and the text boxes set durations in seconds.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;
using Zenrilin.WPF.Controls.ImageControls;

namespace ImageControls_Sample_Project
{
	public partial class MainWindow : Window
	{
		/// <summary>
		/// Folder the program runs from, set once in the constructor and used to find the Images
		/// folder.
		/// </summary>
		private string AppPath;
		/// <summary>
		/// True only between a pause and the next start or resume; it guards the resume button.
		/// </summary>
		private bool isPaused;

		public MainWindow()
		{
			AppPath = AppDomain.CurrentDomain.BaseDirectory;
			isPaused = false;
			InitializeComponent();
		}

		private void Window_Loaded(object sender, RoutedEventArgs e)
		{
			// The list is assigned once, when the window loads.
			slideShow.ImageInfoList = CreateListOfImagesWithSpecificeffectForEveryImage();
		}

		private List<ImageInfo> CreateListOfImagesWithSpecificeffectForEveryImage()
		{
			// SlideShow needs absolute paths, so each picture is found in the Images folder beside
			// the program.
			string imagesPath = Path.Combine(AppPath, "Images");
			List<ImageInfo> list = new List<ImageInfo>();
			list.Add(new ImageInfo(Path.Combine(imagesPath, "Red.png"), "Red", SlideShow.SlidingEffectEnum.FadeIn));
			list.Add(new ImageInfo(Path.Combine(imagesPath, "Orange.png"), "Orange", SlideShow.SlidingEffectEnum.MoveInFromLeft));
			list.Add(new ImageInfo(Path.Combine(imagesPath, "Green.png"), "Green", SlideShow.SlidingEffectEnum.MoveInFromTop));
			list.Add(new ImageInfo(Path.Combine(imagesPath, "Blue.png"), "Blue", SlideShow.SlidingEffectEnum.ZoomInFromMiddle));
			list.Add(new ImageInfo(Path.Combine(imagesPath, "Purple.png"), "Purple", SlideShow.SlidingEffectEnum.ZoomInFromBottomRight));
			return list;
		}

		private void slideShow_ImageChanged(object sender, RoutedEventArgs e)
		{
			SlideShow slideShow = sender as SlideShow;
			if (slideShow != null)
			{
				// Shows a one-based position: index 2 of 5 images gives "3/5", and an empty list
				// gives "0/0" rather than "1/0".
				slideShow.NavigationText = (slideShow.ImageInfoList.Count > 0 ? slideShow.CurrentImageIndex + 1 : 0) + "/" + slideShow.ImageInfoList.Count;
			}
		}

		private void btnAutoPlay_Click(object sender, RoutedEventArgs e)
		{
			// One handler serves all three buttons, so it tells them apart by the event's original
			// source; other buttons fall through unchanged.
			Button button = e.OriginalSource as Button;
			if (button != null)
			{
				if (button == btnStartSlideShow)
				{
					slideShow.StartSlideShow();
					isPaused = false;
				}
				else if (button == btnStopSlideShow)
				{
					slideShow.PauseSlideShow();
					isPaused = true;
				}
				else if (button == btnResumeSlideShow && isPaused)
				{
					// Reached only after a pause, so Resume before any Pause, or a second Resume,
					// does nothing.
					slideShow.ResumeSlideShow();
					isPaused = false;
				}
			}
		}

		private void GroupBoxUISettings_Checked(object sender, RoutedEventArgs e)
		{
			// One handler serves the whole group; the original source identifies the box, and each
			// box maps to one SlideShow option, mirrored by the Unchecked handler below.
			CheckBox checkBox = e.OriginalSource as CheckBox;
			if (checkBox != null)
			{
				if (checkBox == chkInSpaceButtons)
				{
					slideShow.ShowButtonsInSpace = true;
				}
				else if (checkBox == chkSmallButtons)
				{
					slideShow.ShowButtonsSmall = true;
				}
				else if (checkBox == chkCaption)
				{
					slideShow.ShowCaption = true;
				}
				else if (checkBox == chkNavigationText)
				{
					slideShow.ShowNavigationText = true;
				}
				else if (checkBox == chkLooping)
				{
					slideShow.Looping = true;
				}
				else if (checkBox == chkSameEffectForAllImages)
				{
					slideShow.UseSameSlidingEffectForAllImages = true;
				}
			}
		}

		private void GroupBoxUISettings_Unchecked(object sender, RoutedEventArgs e)
		{
			CheckBox checkBox = e.OriginalSource as CheckBox;
			if (checkBox != null)
			{
				if (checkBox == chkInSpaceButtons)
				{
					slideShow.ShowButtonsInSpace = false;
				}
				else if (checkBox == chkSmallButtons)
				{
					slideShow.ShowButtonsSmall = false;
				}
				else if (checkBox == chkCaption)
				{
					slideShow.ShowCaption = false;
				}
				else if (checkBox == chkNavigationText)
				{
					slideShow.ShowNavigationText = false;
				}
				else if (checkBox == chkLooping)
				{
					slideShow.Looping = false;
				}
				else if (checkBox == chkSameEffectForAllImages)
				{
					slideShow.UseSameSlidingEffectForAllImages = false;
				}
			}
		}

		private void txtImageDuration_TextChanged(object sender, TextChangedEventArgs e)
		{
			TextBox textBox = sender as TextBox;
			if (textBox != null)
				try
				{
					// Non-numeric text throws here and the empty catch keeps the old duration, so
					// half-typed input is ignored; zero or negative values are skipped too.
					float seconds = Conversions.ToSingle(textBox.Text);
					if (seconds > 0f) slideShow.SlideDuration = TimeSpan.FromSeconds(seconds);
				}
				catch (Exception)
				{
				}
		}

		private void txtEffectDuration_TextChanged(object sender, TextChangedEventArgs e)
		{
			TextBox textBox = sender as TextBox;
			if (textBox != null)
				try
				{
					// Same rules as the slide duration: invalid or non-positive input leaves the
					// effect duration unchanged.
					float seconds = Conversions.ToSingle(textBox.Text);
					if (seconds > 0f) slideShow.SlidingEffectDuration = TimeSpan.FromSeconds(seconds);
				}
				catch (Exception)
				{
				}
		}
	}
}
