@echo off
rem 升级完成后由 Update.exe 运行
