/*
 * Shows a modal dialog with facts about the stream loaded in a shared VideoPlayback player and
 * lets the user change image settings, playback rate, aspect ratio and volume while the video
 * plays. Load first checks that a stream is loaded. It then reads the current settings into
 * fields, widens the slider ranges, sets each slider and its value label, and moves the window.
 * Each slider's Scroll handler writes its value straight to the player, so changes are live before
 * OK. "Set default values" pushes fixed values, Cancel writes the load-time snapshot back, and OK
 * keeps whatever the player currently has.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using DebugOutput = TORLATIX.DebugUtilities.DebugOutput;

namespace TORLATIX.Multimedia.Video
{
	/// <summary>
	/// Summary description for dlgVideoPlaybackProperties.
	/// </summary>
	public class dlgVideoPlaybackProperties : System.Windows.Forms.Form
	{

		/// <summary>
		/// Used as the source tag in every DebugOutput error message written by this dialog.
		/// </summary>
		private const string csClassName = "dlgVideoPlaybackProperties";
		
		/// <summary>
		/// Brightness, contrast and saturation share the range -100..100 with 0 as neutral, and
		/// Load copies these ranges onto the sliders.
		/// </summary>
		private const int    coBrightnessMin  =   -100;
		private const int    coBrightnessMax  =    100;
		private const int    coBrightnessDef  =      0;
		
		private const int    coContrastMin    =   -100;
		private const int    coContrastMax    =    100;
		private const int    coContrastDef    =      0;
		
		private const int    coSaturationMin  =   -100;
		private const int    coSaturationMax  =    100;
		private const int    coSaturationDef  =      0;
		
		/// <summary>
		/// Hue spans -180..180, wider than the designer's -100..100 for sliHue, so Load must
		/// reapply the range before setting a hue value.
		/// </summary>
		private const int    coHueMin         =   -180;
		private const int    coHueMax         =    180;
		private const int    coHueDef         =      0;
		
		/// <summary>
		/// With the factor of 1000, Load turns this range into slider 5..10000, replacing the
		/// designer maximum of 1000.
		/// </summary>
		private const double coGammaMin       =   0.005;
		private const double coGammaMax       =      10;
		private const double coGammaDef       =       1;
		/// <summary>
		/// Gamma, playback rate and aspect ratio are doubles, but the sliders hold ints. These
		/// factors convert between them, so gamma 0.005..10 maps to slider 5..10000.
		/// </summary>
		private const double coGammaFak       =    1000;
		
		/// <summary>
		/// Scaled by 10, rate 0..10 becomes slider 0..100. A rate of 0 is reachable at the slider's
		/// left end.
		/// </summary>
		private const double coPlaybackMin    =      0;
		private const double coPlaybackMax    =     10;
		private const double coPlaybackDef    =      1;
		private const double coPlaybackFak    =     10;
		
		/// <summary>
		/// Scaled by 100, the ratio range 0.5..2.0 becomes slider 50..200, the same as the designer
		/// values.
		/// </summary>
		private const double coVideoAspectMin =    0.5;
		private const double coVideoAspectMax =    2.0;
		private const double coVideoAspectFak =    100;
		
		/// <summary>
		/// Volume runs from -10000 up to 0, so 0 is the top of the range.
		/// </summary>
		private const int    coVolumeMin      = -10000;
		private const int    coVolumeMax      =      0;
		private const int    coVolumeDef      =      0;

		/// <summary>
		/// Fixed captions for the rows; no code reads them after InitializeComponent.
		/// </summary>
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label label12;
		/// <summary>
		/// Read-only stream facts, filled once in Load and never updated while the dialog is open.
		/// </summary>
		private System.Windows.Forms.Label lblVideoFile;
		private System.Windows.Forms.Label lblVideoDecoder;
		private System.Windows.Forms.Label lblAudioDecoder;
		private System.Windows.Forms.Label lblDuration;
		private System.Windows.Forms.Label lblFrameSize;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// One slider per setting. Each slider has a Scroll handler that sends its scaled value to
		/// the player.
		/// </summary>
		private System.Windows.Forms.TrackBar sliBrightness;
		private System.Windows.Forms.TrackBar sliContrast;
		private System.Windows.Forms.TrackBar sliSaturation;
		private System.Windows.Forms.TrackBar sliHue;
		private System.Windows.Forms.TrackBar sliGamma;
		private System.Windows.Forms.TrackBar sliPlaybackRate;
		private System.Windows.Forms.TrackBar sliAspectRatio;
		private System.Windows.Forms.TrackBar sliVolume;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.Button cmdShowFilterGraph;
		private System.Windows.Forms.Button cmdOK;
		/// <summary>
		/// Value labels show each setting in player units (gamma, rate and ratio as decimals), not
		/// as raw slider positions.
		/// </summary>
		private System.Windows.Forms.Label lblBrightness;
		private System.Windows.Forms.Label lblContrast;
		private System.Windows.Forms.Label lblSaturation;
		private System.Windows.Forms.Label lblHue;
		private System.Windows.Forms.Label lblGamma;
		private System.Windows.Forms.Label lblPlaybackRate;
		private System.Windows.Forms.Label lblAspectRatio; 
		private System.Windows.Forms.Label lblVolume;
		private System.Windows.Forms.Button cmdCancel;
		private System.Windows.Forms.Button cmdSetDefaultValues;

		/// <summary>
		/// The player is shared with the caller and not disposed here.
		/// </summary>
		private VideoPlayback m_oPlayer;
		/// <summary>
		/// Requested screen position, applied only at the end of a successful Load.
		/// </summary>
		private int    m_iPosX;
		private int    m_iPosY;
		/// <summary>
		/// Values read in Load, kept so that Cancel can put them back.
		/// </summary>
		private int    m_iBrightness;
		private int    m_iContrast;
		private int    m_iSaturation;
		private int    m_iHue;
		private double m_fGamma;
		private double m_fPlaybackRate;
		/// <summary>
		/// Aspect X/Y as read from the player. Reset and Cancel send this original pair again.
		/// </summary>
		private double m_fVideoAspectX;
		private double m_fVideoAspectY;
		/// <summary>
		/// X/Y ratio, or 0 when AspectY is 0. It only seeds the aspect slider and label; Scroll
		/// recomputes from the slider instead.
		/// </summary>
		private double m_fAspectRatio;
		private int    m_iVolume;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// disposing is true only on an explicit Dispose call. Only then are the designer's
			// components released; base.Dispose runs in both cases.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.label9 = new System.Windows.Forms.Label();
			this.label10 = new System.Windows.Forms.Label();
			this.label11 = new System.Windows.Forms.Label();
			this.label12 = new System.Windows.Forms.Label();
			this.lblVideoFile = new System.Windows.Forms.Label();
			this.lblVideoDecoder = new System.Windows.Forms.Label();
			this.lblAudioDecoder = new System.Windows.Forms.Label();
			this.lblDuration = new System.Windows.Forms.Label();
			this.lblFrameSize = new System.Windows.Forms.Label();
			this.sliBrightness = new System.Windows.Forms.TrackBar();
			this.sliContrast = new System.Windows.Forms.TrackBar();
			this.sliSaturation = new System.Windows.Forms.TrackBar();
			this.sliHue = new System.Windows.Forms.TrackBar();
			this.sliGamma = new System.Windows.Forms.TrackBar();
			this.sliPlaybackRate = new System.Windows.Forms.TrackBar();
			this.sliAspectRatio = new System.Windows.Forms.TrackBar();
			this.sliVolume = new System.Windows.Forms.TrackBar();
			this.label13 = new System.Windows.Forms.Label();
			this.cmdShowFilterGraph = new System.Windows.Forms.Button();
			this.cmdOK = new System.Windows.Forms.Button();
			this.lblBrightness = new System.Windows.Forms.Label();
			this.lblContrast = new System.Windows.Forms.Label();
			this.lblSaturation = new System.Windows.Forms.Label();
			this.lblHue = new System.Windows.Forms.Label();
			this.lblGamma = new System.Windows.Forms.Label();
			this.lblPlaybackRate = new System.Windows.Forms.Label();
			this.lblAspectRatio = new System.Windows.Forms.Label();
			this.lblVolume = new System.Windows.Forms.Label();
			this.cmdCancel = new System.Windows.Forms.Button();
			this.cmdSetDefaultValues = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.sliBrightness)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sliContrast)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sliSaturation)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sliHue)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sliGamma)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sliPlaybackRate)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sliAspectRatio)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sliVolume)).BeginInit();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(0, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(120, 23);
			this.label1.TabIndex = 0;
			this.label1.Text = "Video file:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(0, 32);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(120, 23);
			this.label2.TabIndex = 1;
			this.label2.Text = "Video decoder:";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(0, 56);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(120, 23);
			this.label3.TabIndex = 2;
			this.label3.Text = "Audio decoder:";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(0, 80);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(120, 23);
			this.label4.TabIndex = 3;
			this.label4.Text = "Duration:";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(0, 104);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(120, 23);
			this.label5.TabIndex = 4;
			this.label5.Text = "Frame size:";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(0, 136);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(120, 23);
			this.label6.TabIndex = 5;
			this.label6.Text = "Brightness:";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(0, 160);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(120, 23);
			this.label7.TabIndex = 6;
			this.label7.Text = "Contrast:";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(0, 184);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(120, 23);
			this.label8.TabIndex = 7;
			this.label8.Text = "Saturation:";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(0, 208);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(120, 23);
			this.label9.TabIndex = 8;
			this.label9.Text = "Hue:";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label10
			// 
			this.label10.Location = new System.Drawing.Point(0, 232);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(120, 23);
			this.label10.TabIndex = 9;
			this.label10.Text = "Gamma:";
			this.label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label11
			// 
			this.label11.Location = new System.Drawing.Point(0, 256);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(120, 23);
			this.label11.TabIndex = 10;
			this.label11.Text = "Playback rate:";
			this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// label12
			// 
			this.label12.Location = new System.Drawing.Point(0, 280);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(120, 23);
			this.label12.TabIndex = 11;
			this.label12.Text = "Aspect ratio:";
			this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblVideoFile
			// 
			this.lblVideoFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblVideoFile.Location = new System.Drawing.Point(128, 8);
			this.lblVideoFile.Name = "lblVideoFile";
			this.lblVideoFile.Size = new System.Drawing.Size(512, 23);
			this.lblVideoFile.TabIndex = 12;
			this.lblVideoFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblVideoDecoder
			// 
			this.lblVideoDecoder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblVideoDecoder.Location = new System.Drawing.Point(128, 32);
			this.lblVideoDecoder.Name = "lblVideoDecoder";
			this.lblVideoDecoder.Size = new System.Drawing.Size(512, 23);
			this.lblVideoDecoder.TabIndex = 13;
			this.lblVideoDecoder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblAudioDecoder
			// 
			this.lblAudioDecoder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblAudioDecoder.Location = new System.Drawing.Point(128, 56);
			this.lblAudioDecoder.Name = "lblAudioDecoder";
			this.lblAudioDecoder.Size = new System.Drawing.Size(512, 23);
			this.lblAudioDecoder.TabIndex = 14;
			this.lblAudioDecoder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblDuration
			// 
			this.lblDuration.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblDuration.Location = new System.Drawing.Point(128, 80);
			this.lblDuration.Name = "lblDuration";
			this.lblDuration.Size = new System.Drawing.Size(144, 23);
			this.lblDuration.TabIndex = 15;
			this.lblDuration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblFrameSize
			// 
			this.lblFrameSize.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblFrameSize.Location = new System.Drawing.Point(128, 104);
			this.lblFrameSize.Name = "lblFrameSize";
			this.lblFrameSize.Size = new System.Drawing.Size(144, 23);
			this.lblFrameSize.TabIndex = 16;
			this.lblFrameSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// sliBrightness
			// 
			this.sliBrightness.AutoSize = false;
			this.sliBrightness.Location = new System.Drawing.Point(120, 144);
			this.sliBrightness.Maximum = 100;
			this.sliBrightness.Minimum = -100;
			this.sliBrightness.Name = "sliBrightness";
			this.sliBrightness.Size = new System.Drawing.Size(192, 16);
			this.sliBrightness.TabIndex = 17;
			this.sliBrightness.TickFrequency = 10;
			this.sliBrightness.Scroll += new System.EventHandler(this.sliBrightness_Scroll);
			// 
			// sliContrast
			// 
			this.sliContrast.AutoSize = false;
			this.sliContrast.Location = new System.Drawing.Point(120, 168);
			this.sliContrast.Maximum = 100;
			this.sliContrast.Minimum = -100;
			this.sliContrast.Name = "sliContrast";
			this.sliContrast.Size = new System.Drawing.Size(192, 16);
			this.sliContrast.TabIndex = 18;
			this.sliContrast.TickFrequency = 10;
			this.sliContrast.Scroll += new System.EventHandler(this.sliContrast_Scroll);
			// 
			// sliSaturation
			// 
			this.sliSaturation.AutoSize = false;
			this.sliSaturation.Location = new System.Drawing.Point(120, 192);
			this.sliSaturation.Maximum = 100;
			this.sliSaturation.Minimum = -100;
			this.sliSaturation.Name = "sliSaturation";
			this.sliSaturation.Size = new System.Drawing.Size(192, 16);
			this.sliSaturation.TabIndex = 19;
			this.sliSaturation.TickFrequency = 10;
			this.sliSaturation.Scroll += new System.EventHandler(this.sliSaturation_Scroll);
			// 
			// sliHue
			// 
			this.sliHue.AutoSize = false;
			this.sliHue.Location = new System.Drawing.Point(120, 216);
			this.sliHue.Maximum = 100;
			this.sliHue.Minimum = -100;
			this.sliHue.Name = "sliHue";
			this.sliHue.Size = new System.Drawing.Size(192, 16);
			this.sliHue.TabIndex = 20;
			this.sliHue.TickFrequency = 10;
			this.sliHue.Scroll += new System.EventHandler(this.sliHue_Scroll);
			// 
			// sliGamma
			// 
			this.sliGamma.AutoSize = false;
			this.sliGamma.LargeChange = 50;
			this.sliGamma.Location = new System.Drawing.Point(120, 240);
			this.sliGamma.Maximum = 1000;
			this.sliGamma.Minimum = 5;
			this.sliGamma.Name = "sliGamma";
			this.sliGamma.Size = new System.Drawing.Size(192, 16);
			this.sliGamma.TabIndex = 21;
			this.sliGamma.TickFrequency = 100;
			this.sliGamma.Value = 5;
			this.sliGamma.Scroll += new System.EventHandler(this.sliGamma_Scroll);
			// 
			// sliPlaybackRate
			// 
			this.sliPlaybackRate.AutoSize = false;
			this.sliPlaybackRate.Location = new System.Drawing.Point(120, 264);
			this.sliPlaybackRate.Maximum = 100;
			this.sliPlaybackRate.Name = "sliPlaybackRate";
			this.sliPlaybackRate.Size = new System.Drawing.Size(192, 16);
			this.sliPlaybackRate.TabIndex = 22;
			this.sliPlaybackRate.TickFrequency = 10;
			this.sliPlaybackRate.Scroll += new System.EventHandler(this.sliPlaybackRate_Scroll);
			// 
			// sliAspectRatio
			// 
			this.sliAspectRatio.AutoSize = false;
			this.sliAspectRatio.Location = new System.Drawing.Point(120, 288);
			this.sliAspectRatio.Maximum = 200;
			this.sliAspectRatio.Minimum = 50;
			this.sliAspectRatio.Name = "sliAspectRatio";
			this.sliAspectRatio.Size = new System.Drawing.Size(192, 16);
			this.sliAspectRatio.TabIndex = 23;
			this.sliAspectRatio.TickFrequency = 10;
			this.sliAspectRatio.Value = 50;
			this.sliAspectRatio.Scroll += new System.EventHandler(this.sliAspectRatio_Scroll);
			// 
			// sliVolume
			// 
			this.sliVolume.AutoSize = false;
			this.sliVolume.Location = new System.Drawing.Point(120, 312);
			this.sliVolume.Maximum = 0;
			this.sliVolume.Minimum = -10000;
			this.sliVolume.Name = "sliVolume";
			this.sliVolume.Size = new System.Drawing.Size(192, 16);
			this.sliVolume.TabIndex = 24;
			this.sliVolume.TickFrequency = 1000;
			this.sliVolume.Scroll += new System.EventHandler(this.sliVolume_Scroll);
			// 
			// label13
			// 
			this.label13.Location = new System.Drawing.Point(0, 304);
			this.label13.Name = "label13";
			this.label13.Size = new System.Drawing.Size(120, 23);
			this.label13.TabIndex = 25;
			this.label13.Text = "Volume:";
			this.label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cmdShowFilterGraph
			// 
			this.cmdShowFilterGraph.Location = new System.Drawing.Point(472, 264);
			this.cmdShowFilterGraph.Name = "cmdShowFilterGraph";
			this.cmdShowFilterGraph.Size = new System.Drawing.Size(152, 24);
			this.cmdShowFilterGraph.TabIndex = 26;
			this.cmdShowFilterGraph.Text = "Show filter graph";
			this.cmdShowFilterGraph.UseVisualStyleBackColor = true;
			this.cmdShowFilterGraph.Click += new System.EventHandler(this.cmdShowFilterGraph_Click);
			// 
			// cmdOK
			// 
			this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.cmdOK.Location = new System.Drawing.Point(552, 296);
			this.cmdOK.Name = "cmdOK";
			this.cmdOK.Size = new System.Drawing.Size(72, 32);
			this.cmdOK.TabIndex = 27;
			this.cmdOK.Text = "OK";
			this.cmdOK.UseVisualStyleBackColor = true;
			this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
			// 
			// lblBrightness
			// 
			this.lblBrightness.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblBrightness.Location = new System.Drawing.Point(320, 136);
			this.lblBrightness.Name = "lblBrightness";
			this.lblBrightness.Size = new System.Drawing.Size(56, 23);
			this.lblBrightness.TabIndex = 28;
			this.lblBrightness.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblContrast
			// 
			this.lblContrast.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblContrast.Location = new System.Drawing.Point(320, 160);
			this.lblContrast.Name = "lblContrast";
			this.lblContrast.Size = new System.Drawing.Size(56, 23);
			this.lblContrast.TabIndex = 29;
			this.lblContrast.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblSaturation
			// 
			this.lblSaturation.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblSaturation.Location = new System.Drawing.Point(320, 184);
			this.lblSaturation.Name = "lblSaturation";
			this.lblSaturation.Size = new System.Drawing.Size(56, 23);
			this.lblSaturation.TabIndex = 30;
			this.lblSaturation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblHue
			// 
			this.lblHue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblHue.Location = new System.Drawing.Point(320, 208);
			this.lblHue.Name = "lblHue";
			this.lblHue.Size = new System.Drawing.Size(56, 23);
			this.lblHue.TabIndex = 31;
			this.lblHue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblGamma
			// 
			this.lblGamma.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblGamma.Location = new System.Drawing.Point(320, 232);
			this.lblGamma.Name = "lblGamma";
			this.lblGamma.Size = new System.Drawing.Size(56, 23);
			this.lblGamma.TabIndex = 32;
			this.lblGamma.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblPlaybackRate
			// 
			this.lblPlaybackRate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblPlaybackRate.Location = new System.Drawing.Point(320, 256);
			this.lblPlaybackRate.Name = "lblPlaybackRate";
			this.lblPlaybackRate.Size = new System.Drawing.Size(56, 23);
			this.lblPlaybackRate.TabIndex = 33;
			this.lblPlaybackRate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblAspectRatio
			// 
			this.lblAspectRatio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblAspectRatio.Location = new System.Drawing.Point(320, 280);
			this.lblAspectRatio.Name = "lblAspectRatio";
			this.lblAspectRatio.Size = new System.Drawing.Size(56, 23);
			this.lblAspectRatio.TabIndex = 34;
			this.lblAspectRatio.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblVolume
			// 
			this.lblVolume.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblVolume.Location = new System.Drawing.Point(320, 304);
			this.lblVolume.Name = "lblVolume";
			this.lblVolume.Size = new System.Drawing.Size(56, 23);
			this.lblVolume.TabIndex = 35;
			this.lblVolume.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cmdCancel
			// 
			this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.cmdCancel.Location = new System.Drawing.Point(472, 296);
			this.cmdCancel.Name = "cmdCancel";
			this.cmdCancel.Size = new System.Drawing.Size(72, 32);
			this.cmdCancel.TabIndex = 36;
			this.cmdCancel.Text = "Cancel";
			this.cmdCancel.UseVisualStyleBackColor = true;
			this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
			// 
			// cmdSetDefaultValues
			// 
			this.cmdSetDefaultValues.Location = new System.Drawing.Point(472, 232);
			this.cmdSetDefaultValues.Name = "cmdSetDefaultValues";
			this.cmdSetDefaultValues.Size = new System.Drawing.Size(152, 24);
			this.cmdSetDefaultValues.TabIndex = 37;
			this.cmdSetDefaultValues.Text = "Set default values";
			this.cmdSetDefaultValues.UseVisualStyleBackColor = true;
			this.cmdSetDefaultValues.Click += new System.EventHandler(this.cmdSetDefaultValues_Click);
			// 
			// dlgVideoPlaybackProperties
			// 
			this.AcceptButton = this.cmdOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.cmdCancel;
			this.ClientSize = new System.Drawing.Size(648, 335);
			this.Controls.Add(this.cmdSetDefaultValues);
			this.Controls.Add(this.cmdCancel);
			this.Controls.Add(this.lblVolume);
			this.Controls.Add(this.lblAspectRatio);
			this.Controls.Add(this.lblPlaybackRate);
			this.Controls.Add(this.lblGamma);
			this.Controls.Add(this.lblHue);
			this.Controls.Add(this.lblSaturation);
			this.Controls.Add(this.lblContrast);
			this.Controls.Add(this.lblBrightness);
			this.Controls.Add(this.cmdOK);
			this.Controls.Add(this.cmdShowFilterGraph);
			this.Controls.Add(this.label13);
			this.Controls.Add(this.sliVolume);
			this.Controls.Add(this.sliAspectRatio);
			this.Controls.Add(this.sliPlaybackRate);
			this.Controls.Add(this.sliGamma);
			this.Controls.Add(this.sliHue);
			this.Controls.Add(this.sliSaturation);
			this.Controls.Add(this.sliContrast);
			this.Controls.Add(this.sliBrightness);
			this.Controls.Add(this.lblFrameSize);
			this.Controls.Add(this.lblDuration);
			this.Controls.Add(this.lblAudioDecoder);
			this.Controls.Add(this.lblVideoDecoder);
			this.Controls.Add(this.lblVideoFile);
			this.Controls.Add(this.label12);
			this.Controls.Add(this.label11);
			this.Controls.Add(this.label10);
			this.Controls.Add(this.label9);
			this.Controls.Add(this.label8);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "dlgVideoPlaybackProperties";
			this.Text = "ValvaRia Video Playback Properties";
			this.Load += new System.EventHandler(this.dlgVideoPlaybackProperties_Load);
			((System.ComponentModel.ISupportInitialize)(this.sliBrightness)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sliContrast)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sliSaturation)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sliHue)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sliGamma)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sliPlaybackRate)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sliAspectRatio)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sliVolume)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// posX/posY are screen coordinates for the dialog. 0 in either one means "use the default
		/// position".
		/// </summary>
		public dlgVideoPlaybackProperties(VideoPlayback Player, int posX, int posY)
		{
			// Controls must exist before anything else touches them. The player is only stored
			// here, and no player call is made until Load.
			InitializeComponent();
			m_oPlayer = Player;
			m_iPosX = posX;
			m_iPosY = posY;
		}

		private void dlgVideoPlaybackProperties_Load(object sender, System.EventArgs e)
		{
			try
			{
				// GetValue returns an object, so each result goes through Convert. If no stream is
				// loaded, none of the other getters are called.
				if (!Convert.ToBoolean(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetBIsStreamLoaded)))
				{
					MessageBox.Show("No video stream loaded");
					// Setting DialogResult while loading closes the modal dialog at once.
					DialogResult = DialogResult.Cancel;
					return;
				}

				lblVideoFile.Text    = Convert.ToString (m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetAFilename));
				lblVideoDecoder.Text = Convert.ToString (m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetAVideoDecodername));
				lblAudioDecoder.Text = Convert.ToString (m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetAAudioDecoderName));
				// The duration is assumed to be in seconds; see the TimeSpan conversion below.
				double fDur          = Convert.ToDouble (m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetDStreamDuration));
				// The player reports duration in seconds, and TimeSpan counts 100 ns ticks, so it
				// is scaled by 1e7. For example, 90.5 s becomes 905,000,000 ticks and displays as
				// 00:01:30.5000000.
				TimeSpan oDur        = new TimeSpan((long)(fDur * 1e7));
				lblDuration.Text     = string.Format("{0}", oDur);
				// Shows width and height as integers, for example "640 x 480".
				lblFrameSize.Text    = string.Format("{0} x {1}", Convert.ToInt32(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetLVideoWidth)), Convert.ToInt32(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetLVideoHeight)));

				// This snapshot is what Cancel writes back. It is taken before any slider is
				// touched, so it reflects the player's state when the dialog opened.
				m_iBrightness        = Convert.ToInt32(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetLBrightness));
				m_iContrast          = Convert.ToInt32(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetLContrast));
				m_iSaturation        = Convert.ToInt32(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetLSaturation));
				m_iHue               = Convert.ToInt32(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetLHue));
				m_fGamma             = Convert.ToDouble(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetDGamma));
				m_fPlaybackRate      = Convert.ToDouble(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetDPlaybackRate));
				m_fVideoAspectX      = Convert.ToDouble(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetDAspectX));
				m_fVideoAspectY      = Convert.ToDouble(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetDAspectY));
				// When AspectY is 0 the ratio falls back to 0 instead of dividing by zero.
				m_fAspectRatio       = m_fVideoAspectY != 0 ? m_fVideoAspectX / m_fVideoAspectY : 0;
				m_iVolume            = Convert.ToInt32(m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetLVolume));

				// Ranges are set before any Value, because TrackBar.Value must lie within
				// Minimum..Maximum. The designer ranges differ from these for hue, gamma and
				// playback rate.
				sliBrightness.Minimum = coBrightnessMin;
				sliBrightness.Maximum = coBrightnessMax;
				
				sliContrast.Minimum   = coContrastMin;
				sliContrast.Maximum   = coContrastMax;
				
				sliSaturation.Minimum = coSaturationMin;
				sliSaturation.Maximum = coSaturationMax;
				
				sliHue.Minimum        = coHueMin;
				sliHue.Maximum        = coHueMax;

				// For example, 0.005 × 1000 gives 5 and 10 × 1000 gives 10000.
				sliGamma.Minimum      = (int)(coGammaMin * coGammaFak);
				sliGamma.Maximum      = (int)(coGammaMax * coGammaFak);
				
				// 0 × 10 gives 0 and 10 × 10 gives 100.
				sliPlaybackRate.Minimum = (int)(coPlaybackMin * coPlaybackFak);
				sliPlaybackRate.Maximum = (int)(coPlaybackMax * coPlaybackFak);

				// 0.5 × 100 gives 50 and 2.0 × 100 gives 200.
				sliAspectRatio.Minimum = (int)(coVideoAspectMin * coVideoAspectFak);
				sliAspectRatio.Maximum = (int)(coVideoAspectMax * coVideoAspectFak);

				sliVolume.Minimum      = coVolumeMin;
				sliVolume.Maximum      = coVolumeMax;

				// A value outside its slider range makes TrackBar.Value throw. The catch below
				// then logs the error, and every later line is skipped, including the window
				// placement.
				sliBrightness.Value   = m_iBrightness;
				lblBrightness.Text    = m_iBrightness.ToString();
				
				sliContrast.Value     = m_iContrast;
				lblContrast.Text      = m_iContrast.ToString();
				
				sliSaturation.Value   = m_iSaturation;
				lblSaturation.Text    = m_iSaturation.ToString();
				
				sliHue.Value          = m_iHue;
				lblHue.Text           = m_iHue.ToString();

				// The (int) cast truncates. For example, gamma 1.2345 × 1000 gives 1234.
				sliGamma.Value        = (int)(m_fGamma * coGammaFak);
				lblGamma.Text         = m_fGamma.ToString("0.000");
				
				// The slider moves in steps of 0.1 over 0..10. For example, a rate of 1.5 maps to
				// 15.
				sliPlaybackRate.Value = (int)(m_fPlaybackRate * coPlaybackFak);
				lblPlaybackRate.Text  = m_fPlaybackRate.ToString("0.0");
				
				// For example, a 16:9 stream has a ratio of 1.777… and maps to 177.
				sliAspectRatio.Value  = Math.Max(sliAspectRatio.Minimum, Math.Min(sliAspectRatio.Maximum, (int)(m_fAspectRatio * coVideoAspectFak)));
				// Unlike the other sliders, the aspect value is clamped, so a ratio of 0 (AspectY
				// was 0) or 3.0 puts the slider at 50 or 200 without throwing. The label still
				// shows the unclamped ratio, for example "0.00".
				lblAspectRatio.Text   = m_fAspectRatio.ToString("0.00");
				
				sliVolume.Value       = m_iVolume;
				lblVolume.Text        = m_iVolume.ToString();
				
				// The caller's position is applied only when both coordinates are non-zero. A 0 in
				// either keeps the default placement.
				if (m_iPosX != 0 && m_iPosY != 0)
				{
					Left = m_iPosX;
					Top  = m_iPosY;
				}
			}
			catch (Exception ex)
			{
				// The failure is only logged. The dialog stays open with whatever controls were
				// set before the exception.
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Errors, csClassName,
											  "dlgVideoPlaybackProperties_Load()",
											  "Exception.\r\n" + ex.ToString() + "\r\n" + ex.StackTrace);
			}
		}

		/// <summary>
		/// Setting TrackBar.Value in code does not raise Scroll, so each setting needs an explicit
		/// SetValue here after its slider and label are updated.
		/// </summary>
		private void cmdSetDefaultValues_Click(object sender, System.EventArgs e)
		{
			try
			{
				sliBrightness.Value = 0;
				lblBrightness.Text  = sliBrightness.Value.ToString();
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLBrightness, sliBrightness.Value);

				sliContrast.Value = 0;
				lblContrast.Text  = sliContrast.Value.ToString();
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLContrast, sliContrast.Value);

				sliSaturation.Value = 0;
				lblSaturation.Text  = sliSaturation.Value.ToString();
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLSaturation, sliSaturation.Value);

				sliHue.Value  = 0;
				lblHue.Text   = sliHue.Value.ToString();
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLHue, sliHue.Value);

				// Gamma 1.0 × 1000 puts the slider at 1000, and the label reads "1.000".
				sliGamma.Value = (int)(1.0 * coGammaFak);
				lblGamma.Text  = 1.0.ToString("0.000");
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDGamma, 1.0);

				// Rate 1.0 × 10 puts the slider at 10, and the label reads "1.0".
				sliPlaybackRate.Value = (int)(1.0 * coPlaybackFak);
				lblPlaybackRate.Text  = 1.0.ToString("0.0");
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDPlaybackRate, 1.0);

				// The aspect "default" is the X/Y pair read when the dialog loaded, not a fixed
				// constant.
				m_fAspectRatio        = m_fVideoAspectY != 0 ? m_fVideoAspectX / m_fVideoAspectY : 0;
				sliAspectRatio.Value  = Math.Max(sliAspectRatio.Minimum, Math.Min(sliAspectRatio.Maximum, (int)(m_fAspectRatio * coVideoAspectFak)));
				lblAspectRatio.Text   = m_fAspectRatio.ToString("0.00");
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDAspectX, m_fVideoAspectX);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDAspectY, m_fVideoAspectY);

				// Volume 0 is the slider's maximum.
				sliVolume.Value = 0;
				lblVolume.Text  = sliVolume.Value.ToString();
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLVolume, 0);
				
				// Here the picture refresh runs before UpdateVideoSize; Cancel calls the two in
				// the opposite order.
				RefreshIfPaused();
				m_oPlayer.ExecuteFunction(VideoPlayback.eVPFuncID.UpdateVideoSize, "");
			}
			catch (Exception ex)
			{
				// A throw stops the sequence part way. Settings before it are applied and later
				// ones keep their current values.
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Errors, csClassName,
											  "cmdSetDefaultValues_Click()",
											  "Exception.\r\n" + ex.ToString() + "\r\n" + ex.StackTrace);
			}
		}

		/// <summary>
		/// Enter this handler both by clicking and by pressing Esc, because the form's CancelButton
		/// is this button. Closing the window from its title bar does not run this handler.
		/// </summary>
		private void cmdCancel_Click(object sender, System.EventArgs e)
		{
			try
			{
				// These restore the values captured in Load. That undoes both slider moves and
				// "Set default values".
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLBrightness, m_iBrightness);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLContrast, m_iContrast);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLSaturation, m_iSaturation);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLHue, m_iHue);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDGamma, m_fGamma);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDPlaybackRate, m_fPlaybackRate);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDAspectX, m_fVideoAspectX);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDAspectY, m_fVideoAspectY);
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLVolume, m_iVolume);

				m_oPlayer.ExecuteFunction(VideoPlayback.eVPFuncID.UpdateVideoSize, "");
				RefreshIfPaused();
			}
			catch (Exception ex)
			{
				DebugOutput.WriteTypedMessage(DebugOutput.DebMsgTypes.Errors, csClassName,
											  "cmdCancel_Click()",
											  "Exception.\r\n" + ex.ToString() + "\r\n" + ex.StackTrace);
			}
			// This runs even when restoring threw, so Cancel always closes the dialog.
			DialogResult  = DialogResult.Cancel;
		}

		private void cmdShowFilterGraph_Click(object sender, System.EventArgs e)
		{
			// Runs the player's ShowGraph function with an empty argument. The dialog stays open,
			// and no setting changes.
			m_oPlayer.ExecuteFunction(VideoPlayback.eVPFuncID.ShowGraph, "");
		}

		private void cmdOK_Click(object sender, System.EventArgs e)
		{
			// The designer already gives cmdOK DialogResult.OK, and it is also the AcceptButton,
			// so Enter closes the dialog too. No player call is made because every change was
			// applied during Scroll.
			DialogResult  = DialogResult.OK;
		}

		private void sliBrightness_Scroll(object sender, System.EventArgs e)
		{
			// Scroll fires for each step of a drag or key press, so the player receives every
			// intermediate value, not only the final one.
			m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLBrightness, sliBrightness.Value);
			lblBrightness.Text = sliBrightness.Value.ToString();
			RefreshIfPaused();
		}
		
		private void sliContrast_Scroll(object sender, System.EventArgs e)
		{
			m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLContrast, sliContrast.Value);
			lblContrast.Text = sliContrast.Value.ToString();
			RefreshIfPaused();
		}
		
		private void sliSaturation_Scroll(object sender, System.EventArgs e)
		{
			m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLSaturation, sliSaturation.Value);
			lblSaturation.Text = sliSaturation.Value.ToString();
			RefreshIfPaused();
		}

		private void sliHue_Scroll(object sender, System.EventArgs e)
		{
			m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLHue, sliHue.Value);
			lblHue.Text = sliHue.Value.ToString();
			RefreshIfPaused();
		}

		private void sliGamma_Scroll(object sender, System.EventArgs e)
		{
			// Division by a double constant gives a fractional result. For example, 5 / 1000 =
			// 0.005.
			double fVal = sliGamma.Value / coGammaFak;
			m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDGamma, fVal);
			lblGamma.Text = fVal.ToString("0.000");
			RefreshIfPaused();
		}

		private void sliPlaybackRate_Scroll(object sender, System.EventArgs e)
		{
			// Integer slider divided by a double constant. For example, slider 15 gives rate 1.5,
			// and slider 0 gives rate 0.
			double fVal = sliPlaybackRate.Value / coPlaybackFak;
			m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDPlaybackRate, fVal);
			// Rate changes do not call RefreshIfPaused.
			lblPlaybackRate.Text = fVal.ToString("0.0");
		}

		private void sliAspectRatio_Scroll(object sender, System.EventArgs e)
		{
			double fRatio = sliAspectRatio.Value / coVideoAspectFak;
			// AspectX stays fixed and Y is derived from the chosen ratio. For example, X = 16 with
			// the slider at 150 gives a ratio of 1.50 and Y ≈ 10.67. The slider minimum of 50
			// keeps the ratio at 0.5 or more, so this never divides by zero.
			double fY     = m_fVideoAspectX / fRatio;
			m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDAspectX, m_fVideoAspectX);
			m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDAspectY, fY);
			lblAspectRatio.Text = fRatio.ToString("0.00");

			// An aspect change takes effect through UpdateVideoSize rather than RefreshIfPaused.
			m_oPlayer.ExecuteFunction(VideoPlayback.eVPFuncID.UpdateVideoSize, "");
		}

		private void sliVolume_Scroll(object sender, System.EventArgs e)
		{
            // Volume is passed unscaled as -10000..0. No picture refresh is needed for an audio
            // change.
            int iVol = sliVolume.Value;
            m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetLVolume, iVol);
            lblVolume.Text = iVol.ToString();
		}
		
		/// <summary>
		/// While the graph is paused or stopped, this sets the stream position to its current
		/// value, so the picture is refreshed with changed image settings. A running graph is left
		/// alone.
		/// </summary>
		private void RefreshIfPaused()
		{
			// The returned object is cast directly to eVPGraphState rather than passed through
			// Convert as the other getters are.
			VideoPlayback.eVPGraphState eState = (VideoPlayback.eVPGraphState)m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetLGraphState);
			if (eState == VideoPlayback.eVPGraphState.PAUSED || eState == VideoPlayback.eVPGraphState.STOPPED)
			{
				// Writing the current position back to the player seeks to the frame already
				// shown, so it is drawn again with the new settings.
				m_oPlayer.SetValue(VideoPlayback.eVPFuncID.SetDStreamPos, m_oPlayer.GetValue(VideoPlayback.eVPFuncID.GetDStreamPos));
			}				
		}
	}
}
