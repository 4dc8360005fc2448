/*
 * Wraps a SlimDX DirectSound playback device. The constructor enumerates the available devices,
 * one of the Open overloads creates the device (default or by GUID) and binds it to a window
 * handle with a cooperative level, SetPrimaryBuffer then sets the primary buffer's PCM format, and
 * Dispose releases the device. SetPrimaryBuffer reads the device field, so an Open call must have
 * created the device first. Each Open replaces that single field, but only the GUID overload
 * disposes the previous device.
 */
using System;
using System.Runtime.InteropServices;

using SlimDX.DirectSound;
using SlimDX.Multimedia;
namespace LANNONOR.Sound
{
    public class SoundManager : IDisposable
    {
        public SlimDX.DirectSound.DeviceCollection _deviceCollection;
        private SlimDX.DirectSound.DirectSound device;
        private int _SamplesPerSecond;
        public SlimDX.DirectSound.DeviceCollection deviceCollection
        {
            get { return _deviceCollection; }
            set
            {
                 _deviceCollection = value;
            }        
        }

        public SlimDX.DirectSound.DirectSound Device
        {
            get { return device; }
        }

        public SoundManager()
        {
            GetPlayDevices();
        }

        public int SamplesPerSecond
        {
            get { return _SamplesPerSecond; }
        }

        /// <summary>
        /// Creates the default playback device and sets its cooperative level.
        /// </summary>
        public bool Open(IntPtr Handle, CooperativeLevel level)
        {
            device = new SlimDX.DirectSound.DirectSound();
            device.SetCooperativeLevel(Handle, level);
            // This is a global SlimDX setting, turned on only after the device has been created
            // and configured, so it affects later SlimDX calls in the process.
            SlimDX.Configuration.ThrowOnError = true;
            return true;
        }
        public bool Open(IntPtr Handle, CooperativeLevel level, System.Guid deviceGuid)
        {
            if (device != null)
                device.Dispose();
            device = null;
            // A DirectSoundException during creation is swallowed, leaving device null so the
            // method returns false instead of throwing.
            try
            {
                device = new SlimDX.DirectSound.DirectSound(deviceGuid);
            }
            catch (SlimDX.DirectSound.DirectSoundException)
            {
            }
            if (device != null)
            {
                device.SetCooperativeLevel(Handle, level);
                return true;
            }
            else
                return false;
        }

        public bool Open(IntPtr Handle, Guid deviceGuid)
        {
            // The GUID form defaults to Priority, while the handle-only form at Open(IntPtr) uses
            // Normal.
            return Open(Handle, CooperativeLevel.Priority, deviceGuid);
        }

        public bool Open(IntPtr Handle)
        {
            return Open(Handle, CooperativeLevel.Normal);
        }


        /// <summary>
        /// Before a playback device's secondary buffers can be played, a primary 
        /// buffer must be described and associated with the device. 
        /// </summary>
        public void SetPrimaryBuffer(short channels, int frequency, short bitRate)
        {
            SoundBufferDescription buffd = new SoundBufferDescription();
            buffd.Flags = BufferFlags.PrimaryBuffer;
            // The wrapper is needed only to assign the format and is disposed when the block ends.
            using (PrimarySoundBuffer pBuffer = new PrimarySoundBuffer(device, buffd))
            {
                WaveFormatExtensible fmt = new WaveFormatExtensible();
                fmt.FormatTag = WaveFormatTag.Pcm;
                fmt.Channels = channels;
                fmt.SamplesPerSecond = frequency;
                fmt.BitsPerSample = bitRate;
                // Integer math: 16 bits and 2 channels give 16/8*2 = 4 bytes per frame, so 44100
                // Hz gives 176400 bytes per second; a bit depth that is not a multiple of 8 is
                // truncated.
                fmt.BlockAlignment = (short)(bitRate / 8 * channels);
                fmt.AverageBytesPerSecond = frequency * fmt.BlockAlignment;
                pBuffer.Format = fmt;
                // Updated only after the Format assignment, so a failed assignment leaves the
                // previous value.
                _SamplesPerSecond = frequency;
            }
        }

        /// <summary>
        /// Retrieves the collection of available playback devices.
        /// </summary>
        public void GetPlayDevices()
        {
            // The constructor calls this, and calling it again replaces the collection with a
            // fresh enumeration.
            _deviceCollection = SlimDX.DirectSound.DirectSound.GetDevices();
        }

        public void Dispose()
        {
            if (device != null)
                device.Dispose();
            // Nulling the field makes a repeated Dispose call do nothing, and the device
            // collection is left as it is.
            device = null;
        }
    }
}
