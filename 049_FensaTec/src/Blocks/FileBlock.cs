/*
 * Wraps a file block, forwarding its directory path, file name and the Translate and ProperCase
 * flags to the wrapper file object taken from the base block when constructed. Nothing is stored
 * locally, so every read returns the wrapper's current value.
 */
using FensaTec.Utils;

namespace FensaTec.Blocks
{
	public class FileBlock : FensaTecBlock
	{
        /// <summary>
        /// Null if the base block is not a file wrapper, in which case every property access
        /// throws.
        /// </summary>
        private FensaTec.Wrapper.IeWareFileBlock _fileBlock;

        public FileBlock() : base( "file" )
        {
            _fileBlock = baseCrmBlock as FensaTec.Wrapper.IeWareFileBlock;
        }

        public FileBlock(string blockName) : base(blockName)
        {
            _fileBlock = baseCrmBlock as FensaTec.Wrapper.IeWareFileBlock;
        }

		~FileBlock()
		{
		}

        public string DirectoryPath 
        {
            set{_fileBlock.DirectoryPath = value;}
            get{return _fileBlock.DirectoryPath;}
        }

        public string FileName 
        {
            set{_fileBlock.FileName = value;}
            get{return _fileBlock.FileName;}
        }

        public bool Translate 
        {
            set{_fileBlock.Translate = value;}
            get{return _fileBlock.Translate;}
        }

        public bool ProperCase 
        {
            set{_fileBlock.ProperCase = value;}
            get{return _fileBlock.ProperCase;}
        }
    }
}
