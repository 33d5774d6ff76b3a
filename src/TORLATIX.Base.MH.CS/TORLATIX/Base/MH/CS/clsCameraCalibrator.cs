/*
 * Calibrates a camera with OpenCV from a folder of chessboard JPEG images, then stores and applies
 * the result. Calibrate finds the chessboard corners in each image, packs the points of the usable
 * images into one array and passes it to DoCoreCalibration. DoCoreCalibration fills the intrinsic,
 * distortion and extrinsic matrices held in fields and measures the fit through
 * ComputeReprojectionError. SaveCameraParams then writes a parameter file, and Calibrate copies a
 * summary into an INI file. LoadCameraParams restores the intrinsic and distortion matrices from
 * such a file instead, and Undistort applies those two matrices only once the calibrated flag is
 * set.
 */
namespace TORLATIX.Base.MH.CS
{
	using openCV;
	using System;
	using System.Drawing;
	using System.IO;
	using System.Runtime.InteropServices;
	using System.Windows.Forms;

	public class clsCameraCalibrator : IDisposable
	{
		/// <summary>
		/// INI file that receives the summary values; its folder also receives the parameter file.
		/// </summary>
		private FileInfo m_iniFile;
		/// <summary>
		/// Base folder for the default path of the image folder dialog.
		/// </summary>
		private DirectoryInfo m_appPath;

		// image pair
		private IplImage m_img1;
		/// <summary>
		/// Undistorted preview of the first image, made at the end of Calibrate; m_img1 holds its
		/// original.
		/// </summary>
		private IplImage m_img2;

		// Intrinsic camera parameters
		private CvMat m_intrParams;
		// Distortion parameters
		private CvMat m_distParams;
		// Extrinsic camera parameters
		private CvMat m_extrParams;

		/// <summary>
		/// Set by LoadCameraParams and by a successful Calibrate, cleared when the core calibration
		/// fails; Undistort corrects an image only while it is set.
		/// </summary>
		private bool m_isCalibrated;
		public bool IsCalibrated
		{
			get
			{
				return m_isCalibrated;
			}
		}

		/// <summary>
		/// A calibration file given here is loaded at once, so Undistort works without calling
		/// Calibrate. appPath must not be null, since its Exists property is read; a folder that
		/// does not exist is replaced by the application's startup path.
		/// </summary>
		public clsCameraCalibrator(FileInfo iniFile, FileInfo calibFile, DirectoryInfo appPath)
		{
			m_iniFile = iniFile;
			if (calibFile != null && calibFile.Exists)
			{
				this.LoadCameraParams(calibFile.FullName);
			}
			if (!appPath.Exists)
				m_appPath = new DirectoryInfo( Application.StartupPath );
			else
				m_appPath = appPath;
		}

		/// <summary>
		/// Frees only the three matrices, each only when it has data; the images are freed
		/// separately through ReleaseImages.
		/// </summary>
		public void Dispose()
		{
			if (m_intrParams.data != IntPtr.Zero)
				cvlib.CvReleaseMat(ref m_intrParams);
			if (m_distParams.data != IntPtr.Zero)
				cvlib.CvReleaseMat(ref m_distParams);
			if (m_extrParams.data != IntPtr.Zero)
				cvlib.CvReleaseMat(ref m_extrParams);
		}

		/// <summary>
		/// Frees the original and undistorted images held in fields, skipping any without image
		/// data.
		/// </summary>
		public void ReleaseImages()
		{
			if (m_img1.imageData != IntPtr.Zero)
				cvlib.CvReleaseImage(ref m_img1);
			if (m_img2.imageData != IntPtr.Zero)
				cvlib.CvReleaseImage(ref m_img2);
		}

		/// <summary>
		/// Returns false when the folder dialog is cancelled, when no image yields a complete
		/// chessboard or when the calibration fails. Otherwise it stores the parameters and shows the first image beside its
		/// undistorted version.
		/// </summary>
		public bool Calibrate(PictureBox picOriginal, PictureBox picUndistorted)
		{
			int i, j;
			int foundPointsCount = 0;
			int nSuccessful = 0;

			CvSize boardSize;

			IplImage imageHandle;

			FolderBrowserDialog fd = new FolderBrowserDialog();
			// The dialog opens on the CalibrationImages subfolder of the base folder.
			fd.SelectedPath = Path.Combine(m_appPath.FullName, "CalibrationImages");
			fd.ShowNewFolderButton = false;
			if (fd.ShowDialog() != DialogResult.OK)
				return false;
			DirectoryInfo di = new DirectoryInfo(fd.SelectedPath);
			// Only .jpg files directly inside the chosen folder are used.
			FileInfo[] images = di.GetFiles("*.jpg");
			int nImages = images.Length;

			// Counts inner corners: 8 by 5 gives 40 points per image.
			boardSize.width = 8;
			boardSize.height = 5;

			// Sized for every image, but only the first nSuccessful times 40 entries are filled.
			CvPoint2D32f[] image_points = new CvPoint2D32f[boardSize.width * boardSize.height * nImages];

			// loop over images
			for (i = 0; i < nImages; i++)
			{
				// allocate storage
				CvPoint2D32f[] foundPoints = new CvPoint2D32f[boardSize.width * boardSize.height];

				// open image file
				m_img1 = cvlib.CvLoadImage(images[i].FullName, 1);

				// check the origin of the image
				// if the it is set to 1, its bottom-left corner defines the origin
				// then it should be remmapped to its top-left corner
				if (m_img1.origin == 1)
				{
					// the flipped image
					IplImage m_img1_flipped = cvlib.CvCloneImage(ref m_img1);
					// refresh the image view
					cvlib.CvFlip(ref m_img1, ref m_img1_flipped, 0);
					// clean up
					cvlib.CvReleaseImage(ref m_img1);
					// our found image is the flipped one
					m_img1 = m_img1_flipped;
				}

				// convert image to grayscale
				imageHandle = cvlib.CvCreateImage(new CvSize(m_img1.width, m_img1.height), 8, 1);
				// Corner detection and subpixel refinement run on this one-channel copy, while the
				// colour image stays available for drawing the corners.
				cvlib.CvCvtColor(ref m_img1, ref imageHandle, cvlib.CV_BGR2GRAY);

				// find checkerboards
				GCHandle pinnedPoints;
				// Pins foundPoints so the native calls write the corners straight into the managed
				// array; the handle is released at the end of each pass.
				IntPtr unmanagedPoints = cvtools.Convert1DArrToPtr(foundPoints, out pinnedPoints);
				// A positive result means the whole 8 by 5 grid was found, so images with partial
				// detections are skipped.
				int checkIfFound = cvlib.CvFindChessboardCorners(ref imageHandle, boardSize, unmanagedPoints, ref foundPointsCount, 0);
				if (checkIfFound > 0)
				{
					// refine corner locations
					cvlib.CvFindCornerSubPix(ref imageHandle, unmanagedPoints, foundPointsCount, new CvSize(11, 11), new CvSize(-1, -1), new CvTermCriteria(cvlib.CV_TERMCRIT_ITER, 30, 0.0));

					// draw corners
					cvlib.CvDrawChessboardCorners(ref m_img1, boardSize, unmanagedPoints, foundPointsCount, checkIfFound);

					// show the detected corners
					picOriginal.Image = cvlib.ToBitmap(m_img1, true);
					picOriginal.SizeMode = PictureBoxSizeMode.Zoom;
					picOriginal.Refresh();

					// fill points array
					for (j = 0; j < boardSize.height * boardSize.width; j++)
					{
						CvPoint2D32f aPoint = new CvPoint2D32f();
						aPoint = foundPoints[j];
						// Packs the points of the usable images with no gaps: corner 5 of the
						// third usable image (nSuccessful = 2) goes to 2 * 40 + 5 = 85.
						image_points[nSuccessful * boardSize.height * boardSize.width + j] = aPoint;
					}

					// increment successfully aquired image counter
					nSuccessful++;
				}
				// clean up
				cvlib.CvReleaseImage(ref imageHandle);
				cvtools.ReleaseHandel(pinnedPoints);
			}
			// No image produced a full grid, so nothing is calibrated.
			if (nSuccessful == 0)
			{
				MessageBox.Show("No chessboard calibration images found in directory:\n" + m_iniFile.DirectoryName, "ValvaRia Pipe Assistant", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				return false;
			}

			CvMat reproj_errs;
			double avg_err;
			// Only the principal point flag is set, so DoCoreCalibration skips its aspect ratio
			// branch.
			int flags = cvlib.CV_CALIB_FIX_PRINCIPAL_POINT;
			// The image size comes from the last image loaded in the loop, so all images are taken
			// to have the same size; square size 1.0 makes one chessboard square the unit of the
			// object points.
			if (!DoCoreCalibration(image_points, new CvSize(m_img1.width, m_img1.height), boardSize, 1.0f, 1.0f, flags, out reproj_errs, out avg_err, nSuccessful))
			{
				// Each exit path releases the per-view error matrix that DoCoreCalibration
				// created.
				cvlib.CvReleaseMat(ref reproj_errs);
				m_isCalibrated = false;
				return false;
			}
			if (m_iniFile.Exists)
			{
				// A folder named Set1 gives CamCalibParams_Set1.txt, written next to the INI file.
				string calibFile = "CamCalibParams_" + di.Name + ".txt";
				SaveCameraParams(m_iniFile.DirectoryName + "/" + calibFile, nSuccessful, new CvSize(m_img1.width, m_img1.height), boardSize, 1.0f, 1.0f, flags, image_points, reproj_errs, avg_err);
				// In the 3x3 camera matrix, the focal lengths lie on the diagonal and the
				// principal point lies in the third column.
				double fxPx = cvlib.CvGetReal2D(ref m_intrParams, 0, 0);
				double fyPx = cvlib.CvGetReal2D(ref m_intrParams, 1, 1);
				double cxPx = cvlib.CvGetReal2D(ref m_intrParams, 0, 2);
				double cyPx = cvlib.CvGetReal2D(ref m_intrParams, 1, 2);
				// Full view angle from half the image width over the focal length: cx = 320 and fx
				// = 320 give 2 * atan(1) = 90 degrees.
				double fovXdeg = 2.0 * Math.Atan(cxPx / fxPx) * (180.0 / Math.PI);
				double fovYdeg = 2.0 * Math.Atan(cyPx / fyPx) * (180.0 / Math.PI);
				if (m_iniFile.Exists)
				{
					// All values go to the General section as text formatted with the current
					// culture.
					clsWinAPI.SetINIString(m_iniFile.FullName, "General", "CameraCalibFile", calibFile);
					clsWinAPI.SetINIString(m_iniFile.FullName, "General", "CameraFxPX", fxPx.ToString());
					clsWinAPI.SetINIString(m_iniFile.FullName, "General", "CameraFyPX", fyPx.ToString());
					clsWinAPI.SetINIString(m_iniFile.FullName, "General", "CameraCxPX", cxPx.ToString());
					clsWinAPI.SetINIString(m_iniFile.FullName, "General", "CameraCyPX", cyPx.ToString());
					clsWinAPI.SetINIString(m_iniFile.FullName, "General", "CameraFovXDEG", fovXdeg.ToString());
					clsWinAPI.SetINIString(m_iniFile.FullName, "General", "CameraFovYDEG", fovYdeg.ToString());
				}
			}
			else
			{
				MessageBox.Show("INI-File not found: " + m_iniFile.FullName, "ValvaRia Pipe Assistant", MessageBoxButtons.OK, MessageBoxIcon.Hand);
			}
			// Set even when the INI file was missing, because the matrices are already filled, and
			// before the preview, which Undistort only corrects once calibrated.
			m_isCalibrated = true;
			// Reloads the first image and shows it beside the undistorted copy that Undistort
			// returns.
			m_img1 = cvlib.CvLoadImage(images[0].FullName, 1);
			m_img2 = Undistort(m_img1);
			picOriginal.Image = cvlib.ToBitmap(m_img1, true);
			picOriginal.SizeMode = PictureBoxSizeMode.Zoom;
			picOriginal.Refresh();
			picUndistorted.Image = cvlib.ToBitmap(m_img2, true);
			picUndistorted.SizeMode = PictureBoxSizeMode.Zoom;
			picUndistorted.Refresh();
			cvlib.CvReleaseMat(ref reproj_errs);
			return true;
		}

		// load the stored calibration data
		public void LoadCameraParams(string calibrationFile)
		{
			if (!File.Exists(calibrationFile))
				return;
			// Mode 0 opens the file for reading.
			CvFileStorage file_storage = cvlib.CvOpenFileStorage(calibrationFile, 0);
			// The node names match those SaveCameraParams writes, so a saved file loads back here.
			CvFileNode mm1 = cvlib.CvGetFileNodeByName(ref file_storage, "camera_matrix");
			CvTypeInfo cvti1 = (CvTypeInfo)cvtools.ConvertPtrToStructure(mm1.info, typeof(CvTypeInfo));
			CvMat cm1 = (CvMat)cvtools.ConvertPtrToStructure(cvlib.CvRead(ref file_storage, ref mm1), typeof(CvMat));
			// The matrices read here become the ones Undistort and Dispose work on.
			m_intrParams = cm1;
			CvFileNode mm2 = cvlib.CvGetFileNodeByName(ref file_storage, "distortion_coefficients");
			CvMat cm2 = (CvMat)cvtools.ConvertPtrToStructure(cvlib.CvRead(ref file_storage, ref mm2), typeof(CvMat));
			m_distParams = cm2;
			cvlib.CvReleaseFileStorage(ref file_storage);
			// Reached only when the file exists, so a missing file leaves the calibrated state
			// unchanged.
			m_isCalibrated = true;
		}

		/// <summary>
		/// Always returns a new clone that the caller owns and must release.
		/// </summary>
		public IplImage Undistort(IplImage srcImage)
		{
			// make a clone of the image
			IplImage dstImage = cvlib.CvCloneImage(ref srcImage);
			// An image without pixel data raises an exception instead of being processed.
			if (srcImage.imageData == IntPtr.Zero)
			{
				throw new Exception("clsCameraCalibrator.Undistort: Image data is zero!");
			}
			// calling undistortion
			if (m_isCalibrated && m_intrParams.data != IntPtr.Zero && m_distParams.data != IntPtr.Zero)
			{
				cvlib.CvUndistort2(ref srcImage, ref dstImage, ref m_intrParams, ref m_distParams);
				return dstImage;
			}
			else
			{
				// Without calibration, or when either matrix is empty, the unchanged copy is
				// returned.
				return dstImage;
			}
		}
		/// <summary>
		/// Bitmap overload that converts to an OpenCV image, undistorts it and converts the result
		/// back.
		/// </summary>
		public Bitmap Undistort(Bitmap srcImage)
		{
			return cvlib.ToBitmap(this.Undistort(cvlib.ToIplImage(srcImage, false)), true);
		}

		/// <summary>
		/// image_points_seq must hold image_count grids of board_size corners packed in row order.
		/// The method leaves the intrinsic, distortion and extrinsic matrices in fields and returns
		/// the per-view errors for the caller to release.
		/// </summary>
		private bool DoCoreCalibration(CvPoint2D32f[] image_points_seq, CvSize img_size, CvSize board_size, float square_size, float aspect_ratio, int flags, out CvMat reproj_errs, out double avg_reproj_err, int image_count)
		{
			// check if the calibration was sucessful
			bool ok;
			int dimension = board_size.width * board_size.height;

			// Init matrices
			m_intrParams = cvlib.CvCreateMat(3, 3, cvlib.CV_64F);
			// One row of four distortion coefficients, the radial and tangential terms OpenCV uses
			// when four are given.
			m_distParams = cvlib.CvCreateMat(1, 4, cvlib.CV_64F);

			// pre-allocate arrays
			CvMat objectPoints = cvlib.CvCreateMat(1, image_count * dimension, cvlib.CV_32FC2);
			CvMat imagePoints = cvlib.CvCreateMat(1, image_count * dimension, cvlib.CV_32FC2);
			// Every view contributes the same number of points, so every entry is set to the grid
			// size.
			CvMat pointCounts = cvlib.CvCreateMat(1, image_count, cvlib.CV_32SC1);
			CvMat rotations = new CvMat(), translations = new CvMat();

			// set the lengths of pointCounts matrix to number of feature points
			cvlib.CvSet(ref pointCounts, new CvScalar(dimension, 0, 0, 0));

			// Fill the 3D corner position in 2D array where each column holds a corner
			for (int k = 0; k < image_count; k++)
			{
				for (int i = 0; i < board_size.height; i++)
				{
					for (int j = 0; j < board_size.width; j++)
					{
						// Row-major index within the packed array: view 1, row 2, column 3 on an
						// 8-wide board gives 1 * 40 + 2 * 8 + 3 = 59.
						cvlib.CvSet2D(ref imagePoints, 0, k * board_size.width * board_size.height + i * board_size.width + j, new CvScalar(image_points_seq[k * board_size.width * board_size.height + i * board_size.width + j].x, image_points_seq[k * board_size.width * board_size.height + i * board_size.width + j].y, 0, 0));
						// The object point is the corner's grid position scaled by the square
						// size, so row 2, column 3 with size 1.0 gives (2, 3).
						cvlib.CvSet2D(ref objectPoints, 0, k * board_size.width * board_size.height + i * board_size.width + j, new CvScalar(i * square_size, j * square_size, 0, 0));
					}
				}
			}

			// initialize matrices
			m_extrParams = cvlib.CvCreateMat(image_count, 6, cvlib.CV_32FC1);
			// rotations and translations are column views into m_extrParams, so the calibration
			// writes its per-view results straight into that field.
			cvlib.CvGetCols(ref m_extrParams, ref rotations, 0, 3);
			cvlib.CvGetCols(ref m_extrParams, ref translations, 3, 6);
			cvlib.CvSetZero(ref m_intrParams);
			cvlib.CvSetZero(ref m_distParams);

			// Seeds the focal ratio only when that flag is requested.
			if ((cvlib.CV_CALIB_FIX_ASPECT_RATIO & flags) > 0)
			{
				cvlib.CvSetReal2D(ref m_intrParams, 0, 0, aspect_ratio);
				cvlib.CvSetReal2D(ref m_intrParams, 1, 1, 1d);
				cvlib.CvSetReal2D(ref m_intrParams, 2, 2, 1d);
			}

			// ok, core calibration operations are done
			cvlib.CvCalibrateCamera2(ref objectPoints, ref imagePoints, ref pointCounts, img_size, ref m_intrParams, ref m_distParams, ref rotations, ref translations, flags);

			// if calibration was successfull, then
			ok = (cvlib.CvCheckArr(ref m_intrParams, 0, 0, 0) > 0 && cvlib.CvCheckArr(ref m_distParams, 0, 0, 0) > 0 && cvlib.CvCheckArr(ref m_extrParams, 0, 0, 0) > 0);

			// also point an eye on the reprojection error computations
			reproj_errs = cvlib.CvCreateMat(1, image_count, cvlib.CV_64FC1);
			// The error is measured even when ok is false. ok is true only when the intrinsic,
			// distortion and extrinsic matrices all hold valid numbers.
			avg_reproj_err = ComputeReprojectionError(ref objectPoints, ref rotations, ref translations, ref imagePoints, ref pointCounts, ref reproj_errs);

			// clean up, and return the result status
			cvlib.CvReleaseMat(ref objectPoints);
			// The rotation and translation views are not released, because they share
			// m_extrParams, which stays alive for saving.
			cvlib.CvReleaseMat(ref imagePoints);
			cvlib.CvReleaseMat(ref pointCounts);
			return ok;
		}

		/// <summary>
		/// Projects each view's object points with the intrinsic and distortion fields and compares
		/// them with the measured image points. It must run after those fields are filled, and it
		/// returns the mean error per point.
		/// </summary>
		private double ComputeReprojectionError(ref CvMat object_points, ref CvMat rot_vects, ref CvMat trans_vects, ref CvMat image_points, ref CvMat point_counts, ref CvMat per_view_errors)
		{
			// Scratch matrix shaped like the image points that receives the projected points.
			CvMat m_img1 = cvlib.CvCreateMat(image_points.rows, image_points.cols, image_points.type);
			CvMat rot = new CvMat(), trans = new CvMat();
			int nImages = rot_vects.rows;
			int nPoints = 0;
			double total_err = 0;
			double err;

			for (int i = 0; i < nImages; i++)
			{
				CvMat proj = new CvMat(), img = new CvMat(), obj = new CvMat();
				// Each view's point count gives its slice of the packed point arrays.
				int count = (int)cvlib.CvGet2D(ref point_counts, 0, i).val1;
				cvlib.CvGetCols(ref object_points, ref obj, nPoints, nPoints + count);
				cvlib.CvGetCols(ref image_points, ref img, nPoints, nPoints + count);
				cvlib.CvGetCols(ref m_img1, ref proj, nPoints, nPoints + count);
				// nPoints is the running offset: view 0 covers columns 0 to 39, view 1 covers 40
				// to 79.
				nPoints += count;

				cvlib.CvGetRow(ref rot_vects, ref rot, i);
				cvlib.CvGetRow(ref trans_vects, ref trans, i);

				cvlib.CvProjectPoints2(ref obj, ref rot, ref trans, ref m_intrParams, ref m_distParams, ref proj);
				// The L1 norm sums the absolute x and y differences over all points of the view.
				err = cvlib.CvNorm(ref img, ref proj, cvlib.CV_L1, IntPtr.Zero);
				if (per_view_errors.data != IntPtr.Zero)
				{
					// Per-view error per point: a sum of 20 over 40 points stores 0.5.
					cvlib.CvSetReal2D(ref per_view_errors, 0, i, err / (double)count);
				}
				total_err += err;
			}
			cvlib.CvReleaseMat(ref m_img1);
			// Total error over all points; nPoints is never zero here, because Calibrate only
			// calls this for at least one usable image.
			return total_err / (double)nPoints;
		}

		/// <summary>
		/// Writes a calibration record that LoadCameraParams can read back, using the matrices held
		/// in fields.
		/// </summary>
		private void SaveCameraParams(string out_filename, int image_count, CvSize img_size, CvSize board_size, float square_size, float aspect_ratio, int flags, CvPoint2D32f[] image_points_seq, CvMat reproj_errs, double avg_reproj_err)
		{
			// Mode 1 opens the file for writing.
			CvFileStorage file_storage = cvlib.CvOpenFileStorage(out_filename, 1);

			GCHandle pinnedJunk;
			pinnedJunk = default(GCHandle);
			CvAttrList junk = new CvAttrList();
			junk.attr = IntPtr.Zero;
			junk.next = IntPtr.Zero;
			// Builds an empty attribute list that is passed to every matrix write below.
			pinnedJunk = GCHandle.Alloc(junk, GCHandleType.Pinned);
			junk.ptr = pinnedJunk.AddrOfPinnedObject();
			pinnedJunk.Free();

			// The timestamp is formatted with the current culture.
			cvlib.CvWriteString(ref file_storage, "calibration_time", DateTime.Now.ToString(), 0);
			cvlib.CvWriteInt(ref file_storage, "image_count", image_count);
			cvlib.CvWriteInt(ref file_storage, "image_width", img_size.width);
			cvlib.CvWriteInt(ref file_storage, "image_height", img_size.height);
			cvlib.CvWriteInt(ref file_storage, "board_width", board_size.width);
			cvlib.CvWriteInt(ref file_storage, "board_height", board_size.height);
			cvlib.CvWriteReal(ref file_storage, "square_size", square_size);

			if ((flags & cvlib.CV_CALIB_FIX_ASPECT_RATIO) > 0)
			{
				cvlib.CvWriteReal(ref file_storage, "aspect_ratio", aspect_ratio);
			}

			if (flags != 0)
			{
				// Writes one comment naming the set flags; the principal point flag alone gives
				// flags: +fix_principal_point.
				string sTemp = "flags: " +
						   (((flags & cvlib.CV_CALIB_USE_INTRINSIC_GUESS) > 0) ? "+use_intrinsic_guess" : "") +
						   (((flags & cvlib.CV_CALIB_FIX_ASPECT_RATIO) > 0) ? "+fix_aspect_ratio" : "") +
						   (((flags & cvlib.CV_CALIB_FIX_PRINCIPAL_POINT) > 0) ? "+fix_principal_point" : "") +
						   (((flags & cvlib.CV_CALIB_ZERO_TANGENT_DIST) > 0) ? "+zero_tangent_dist" : "");
				cvlib.CvWriteComment(ref file_storage, sTemp, 0);
			}
			cvlib.CvWriteInt(ref file_storage, "flags", flags);
			// These two node names are the ones LoadCameraParams looks up.
			cvlib.CvWrite(ref file_storage, "camera_matrix", m_intrParams.ptr, junk);
			cvlib.CvWrite(ref file_storage, "distortion_coefficients", m_distParams.ptr, junk);
			cvlib.CvWriteReal(ref file_storage, "avg_reprojection_error", avg_reproj_err);
			// Per-view errors and extrinsic parameters are written only when their matrices hold
			// data.
			if (reproj_errs.data != IntPtr.Zero)
			{
				cvlib.CvWrite(ref file_storage, "per_view_reprojection_errors", reproj_errs.ptr, junk);
			}
			if (m_extrParams.data != IntPtr.Zero)
			{
				cvlib.CvWriteComment(ref file_storage, "a set of 6-tuples (rotation vector + translation vector) for each view", 0);
				cvlib.CvWrite(ref file_storage, "extrinsic_parameters", m_extrParams.ptr, junk);
			}
			cvlib.CvWriteComment(ref file_storage, "End of File", 0);
			cvlib.CvReleaseFileStorage(ref file_storage);
		}
	}
}
