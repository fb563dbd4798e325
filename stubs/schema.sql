create table NT_PATCHES_UPDATE (NPU_CODE integer primary key, NPU_REMARKS int, NPU_STATUS text, NPU_PROCESS_STATUS text,
  NPU_PROCESS_REMARKS text, NPU_SAVETO text, NPU_UPDATE_VERSION text, NPU_UPDATE_EXE_VERSION text,
  NPU_PRODUCT_URL text, NPU_PRODUCT_NAME text, npu_spack_hash text);
create table shop_mast (EDITION int, DBPATH text);
attach 'medishopdb.db' as medishopdb;
attach 'RPOS7.db' as RPOS7;
attach 'RayMedi.db' as RayMedi;
create table medishopdb.MED_SHOP_MAST (msm_rcver text, MSM_DEFAULT int);
create table RPOS7.MED_SHOP_MAST (msm_rcver text, MSM_DEFAULT int);
create table RayMedi.solbenia_product_config (GPC_CRNT_VERID text);
create table medishopdb.med_notify_trans (mnt_name text, mnt_value text, mnt_status text);
create table RPOS7.med_notify_trans (mnt_name text, mnt_value text, mnt_status text);
create table RayMedi.med_notify_trans (mnt_name text, mnt_value text, mnt_status text);
